/*
 * Signature for a parameterless callback raised when a node is selected.
 */
namespace Telmevio.Controls
{
    public delegate void NodeSelectEventHandler();
}
