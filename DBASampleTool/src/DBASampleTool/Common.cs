namespace DBASampleTool
{
    /// <summary>
    /// Values shared by the editor's forms
    /// </summary>
    internal static class Common
    {
        /// <summary>
        /// Registry key under which the editor keeps its settings
        /// </summary>
        internal static string baseRegistryPath = @"HKEY_CURRENT_USER\Software\VistaDB\TableEditor";
    }
}
