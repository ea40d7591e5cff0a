namespace EnvDTE
{
    using System;
    using System.Reflection;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Document interface allows manipulation of the active document.
    /// </summary>
    [ComImport, TypeIdentifier, DefaultMember("Name"), Guid("63EB5C39-CA8F-498E-9A66-6DD4A27AC95B")]
    public interface Document
    {
        /// <summary>
        /// The full name of the document.
        /// </summary>
        /// <value>
        /// A <see cref="string"/> representing the fully qualified name
        /// </value>
        /// <returns>
        /// Read only
        /// </returns>
        string FullName { [DispId(0x67)] [return: MarshalAs(UnmanagedType.BStr)] get; }

    }

}
