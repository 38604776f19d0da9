/*
 * Read-only identity and state of a device, implemented by DOMBluetoothLEDevice.
 */
namespace belvara
{
    public interface IDOMDevice
    {
        string Id { get; }
        byte DeviceType { get; }
        byte[] SerialNo { get; }
        byte[] CPUID { get; }
        byte[] ObjectID { get; }
        string Name { get; }
        bool IsEnabled { get; }
    }
}
