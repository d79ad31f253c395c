using System.CodeDom.Compiler;
using System.ComponentModel;

namespace VSTManager.My
{
    /// <summary>
    /// The My.Computer object that the plug-in scan uses to check files and folders.
    /// </summary>
    [GeneratedCode("MyTemplate", "8.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)]
    internal static class MyProject
    {
        internal static MyComputer Computer { get; } = new MyComputer();
    }
}
