namespace EnvDTE80
{
    using EnvDTE;
    using System;
    using System.Reflection;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The DTE object is the highest-level object in the Visual Studio Automation Object Model.
    /// </summary>
    [ComImport, DefaultMember("Name"), TypeIdentifier, Guid("2EE1E9FA-0AFE-4348-A89F-ED9CB45C99CF")]
    public interface DTE2 : _DTE
    {
        /// <summary>
        /// Retrieves a reference to the document in the active window
        /// </summary>
        Document ActiveDocument
        { [DispId(0xdd)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
