/*
 * Sorts file paths for routines that take a non-generic IComparer. The constructor fixes one key
 * and direction. Each Compare call builds FileInfo objects from the two items' ToString text, then
 * compares name, extension or a timestamp, swapping the operands for the reversed keys.
 */
namespace TurboBrowser
{
    using System;
    using System.Collections;

    public class FileComparer : IComparer
    {
        /// <summary>
        /// Holds the int value of the chosen CompareBy member, which the switch matches against
        /// cast enum values; a number outside the enum falls to the name default.
        /// </summary>
        private int _CompareBy;

        /// <summary>
        /// The first five members compare the first item to the second; the last five compare the
        /// same key with the items swapped, which reverses the order.
        /// </summary>
        public enum CompareBy
        {
            aName,
            aLastWriteTime,
            aCreationTime,
            aLastAccessTime,
            aType,
            dName,
            dLastWriteTime,
            dCreationTime,
            dLastAccessTime,
            dType,
        }

        public FileComparer(CompareBy compareBy)
        {
            _CompareBy = (int)compareBy;
        }

        int IComparer.Compare(object x, object y)
        {
            int result = 0;
            // Any item whose ToString gives a path works here; a null item throws
            // NullReferenceException before any comparison.
            System.IO.FileInfo file1 = new System.IO.FileInfo(x.ToString());
            System.IO.FileInfo file2 = new System.IO.FileInfo(y.ToString());

            switch (_CompareBy)
            {
                case (int)CompareBy.aLastWriteTime:
                    result = DateTime.Compare(file1.LastWriteTime, file2.LastWriteTime);
                    break;
                case (int)CompareBy.aCreationTime:
                    result = DateTime.Compare(file1.CreationTime, file2.CreationTime);
                    break;
                case (int)CompareBy.aLastAccessTime:
                    result = DateTime.Compare(file1.LastAccessTime, file2.LastAccessTime);
                    break;
                case (int)CompareBy.dLastWriteTime:
                    result = DateTime.Compare(file2.LastWriteTime, file1.LastWriteTime);
                    break;
                case (int)CompareBy.dCreationTime:
                    result = DateTime.Compare(file2.CreationTime, file1.CreationTime);
                    break;
                case (int)CompareBy.dLastAccessTime:
                    result = DateTime.Compare(file2.LastAccessTime, file1.LastAccessTime);
                    break;
                case (int)CompareBy.aType:
                    result = new CaseInsensitiveComparer().Compare(file1.Extension, file2.Extension);
                    break;
                // The operands are swapped: for a.txt and b.txt this compares b.txt with a.txt,
                // gets a positive result, and so sorts b.txt first.
                case (int)CompareBy.dName:
                    result = new CaseInsensitiveComparer().Compare(file2.Name, file1.Name);
                    break;
                case (int)CompareBy.dType:
                    result = new CaseInsensitiveComparer().Compare(file2.Extension, file1.Extension);
                    break;
                case (int)CompareBy.aName:
                default:
                    result = new CaseInsensitiveComparer().Compare(file1.Name, file2.Name);
                    break;
            }

            return result;
        }
    }
}
