/*
 * Holds one file entry as an icon plus four display strings, with no parsing or validation; size
 * and date arrive already formatted as text.
 */
namespace TurboBrowser
{
    using System;
    using System.Drawing;

    public class Files
    {
        private Icon IconValue;
        private string FileNameValue;
        private string FileSizeValue;
        private string FileLastModifiedValue;
        private string FileTypeValue;


        /// <summary>
        /// Leaves every field null until the properties are set.
        /// </summary>
        public Files()
        {
        }

        /// <summary>
        /// Arguments are stored in the order icon, name, size, last-modified, type; swapped strings
        /// at a call site land in the wrong properties without any error.
        /// </summary>
        public Files(
         Icon MyIcon,
         string FileName,
         string FileSize,
         string FileLastModified,
         string FileType)
        {
            IconValue = MyIcon;
            FileNameValue = FileName;
            FileSizeValue = FileSize;
            FileLastModifiedValue = FileLastModified;
            FileTypeValue = FileType;
        }


        public Icon MyIcon
        {
            set { IconValue = value; }
            get { return IconValue; }
        }

        public String FileName
        {
            set { FileNameValue = value; }
            get { return FileNameValue; }
        }

        public string FileSize
        {
            set { FileSizeValue = value; }
            get { return FileSizeValue; }
        }

        public String LastModified
        {
            set { FileLastModifiedValue = value; }
            get { return FileLastModifiedValue; }
        }

        public String FileType
        {
            set { FileTypeValue = value; }
            get { return FileTypeValue; }
        }
    }
}
