// Stand-in for the barcode label library: the barcode symbologies a label can be drawn in.
namespace Barcode
{
    public enum BarcodeEnum
    {
        Code39
    }
}
