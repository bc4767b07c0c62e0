/*
 * Carries one attachment as plain serializable data: its own id, the owning DocumentId, name, MIME
 * type, extension, size, description, creation time and raw bytes, with no logic beyond field
 * access.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Attachment
    {
        private long _attachmentId;

        public long AttachmentId
        {
            get { return _attachmentId; }
            set { _attachmentId = value; }
        }
        private long _documentId;

        public long DocumentId
        {
            get { return _documentId; }
            set { _documentId = value; }
        }
        private string _attachmentName;

        public string AttachmentName
        {
            get { return _attachmentName; }
            set { _attachmentName = value; }
        }
        private string _mimeType;

        public string MimeType
        {
            get { return _mimeType; }
            set { _mimeType = value; }
        }
        /// <summary>
        /// AttachmentSize is set on its own and is not computed from AttachmentContent.Length, so
        /// the two can disagree unless the caller sets both together.
        /// </summary>
        private long _attachmentSize;

        public long AttachmentSize
        {
            get { return _attachmentSize; }
            set { _attachmentSize = value; }
        }
        /// <summary>
        /// The getter returns the stored array itself, so changing its bytes changes this object's
        /// content too.
        /// </summary>
        private byte[] _attachmentContent;

        public byte[] AttachmentContent
        {
            get { return _attachmentContent; }
            set { _attachmentContent = value; }
        }

        private string _description;

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }
        /// <summary>
        /// DateCreated is not nullable; if it is never set it holds DateTime.MinValue rather than
        /// null.
        /// </summary>
        private DateTime _dateCreated;

        public DateTime DateCreated
        {
            get { return _dateCreated; }
            set { _dateCreated = value; }
        }

        private string _extension;

        public string Extension
        {
            get { return _extension; }
            set { _extension = value; }
        }



    }
}
