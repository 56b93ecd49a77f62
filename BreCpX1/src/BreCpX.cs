/*
 * Declares BreCpX as a COM interface whose CoClass is BreCpXClass, so new BreCpX() creates that
 * class, and an empty event interface.
 */
namespace BreCpX1 {
    
    [System.Runtime.InteropServices.GuidAttribute("BBB16D41-1935-46F9-AB7D-F9BF0FA54B44")]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BreCpXClass))]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface BreCpX : IBreCpX {
    }
    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public interface IBreCpXEvents_Event {
    }
}
