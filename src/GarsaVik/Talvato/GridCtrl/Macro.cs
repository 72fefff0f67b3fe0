/*
 * Shared constants: the window close message and a resource name pattern with a language slot.
 */
namespace Talvato.GridCtrl
{
    public abstract class Macro
    {
        public const int WM_CLOSE = 0x10;
        public const string RESOURCE_NAME = "talvato.{0}";
    }
}
