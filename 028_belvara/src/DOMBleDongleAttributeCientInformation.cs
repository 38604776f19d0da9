/*
 * Holds one attribute reported during discovery: UUID, attribute handle and connection.
 */
using BgApiDriver;

namespace belvara
{
    public class DOMBleDongleAttributeCientInformation
    {
        public byte[] UUID { get; set; }
        public int CharacteristicHandle { get; set; }
        public int ConnectionHandle { get; set; }
    }
}
