' Stand-in for Windows' Notepad (notepad.exe) and WordPad (write.exe), host programs that Linux and
' Mono lack. The parts start them by bare name (Shell "Notepad.exe <file>", belbeza's "write.exe
' <file>.rtf"); db/setup.sh links this program into /usr/local/bin under those names. It shows the
' file named on its command line in a read-only window titled with the file's name: an .rtf as
' rich text, any other file as plain text; a file not found shows empty, as Notepad's new file of
' that name. Nothing more.
Imports System.Windows.Forms

Module Notepad
    Sub Main(args As String())
        ' Notepad takes the rest of its command line as the file name, blanks and all
        Dim file As String = String.Join(" ", args)
        Dim f As New Form With {.Text = IO.Path.GetFileName(file), .Width = 800, .Height = 600}
        If file.EndsWith(".rtf", StringComparison.OrdinalIgnoreCase) Then
            Dim r As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
            If IO.File.Exists(file) Then r.LoadFile(file, RichTextBoxStreamType.RichText)
            f.Controls.Add(r)
        Else
            f.Controls.Add(New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                           .WordWrap = False, .TabStop = False, .Text = If(IO.File.Exists(file), IO.File.ReadAllText(file, System.Text.Encoding.Default), "")})
        End If
        Application.Run(f)
    End Sub
End Module
