Option Strict On
Option Explicit On

Partial Module ELS5DECL

End Module
