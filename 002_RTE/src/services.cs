/*
 * Internal filter options as flags with None at zero, and uploader file-system actions.
 */
namespace RTE
{
    using System;

    [Flags]
    internal enum RTEFilterOption
    {
        None,
        HTML2BBCode,
        ConvertToXHTML
    }

    internal enum UploaderFSAction
    {
        Perist,
        Common
    }
}
