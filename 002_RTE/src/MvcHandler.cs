/*
 * Handles one upload request as an HTTP handler, where a subclass supplies the limits and judges
 * the received file. ProcessRequest creates an uploader for the request, copies in the subclass's
 * limits and pre-processes the request. It replies only to validation requests, with OK or an
 * error. Either reply carries any text passed to SetServerData.
 */
using System;
using System.Web;

namespace RTE
{
    internal abstract class MvcHandler : IHttpHandler
    {
        private MvcUploader _uploader;
        private string _data;
        private MvcUploadFile _file;

        protected MvcHandler()
        {
        }

        public abstract UploaderValidateOption GetValidateOption();

        public abstract void OnUploaderInit(MvcUploader uploader);

        public abstract void OnFileUploaded(MvcUploadFile file);

        /// <summary>
        /// Returns false because each instance keeps per-request state in its fields.
        /// </summary>
        bool IHttpHandler.IsReusable
        {
            get { return false; }
        }

        void IHttpHandler.ProcessRequest(HttpContext context)
        {
            using (_uploader = new MvcUploader(context))
            {
                UploaderValidateOption option = GetValidateOption();
                if (option == null)
                {
                    _uploader.WriteValidationError("invalid code, GetValidateOption returns null!");
                    return;
                }

                _uploader.MaxSizeKB = option.MaxSizeKB;
                _uploader.AllowedFileExtensions = option.AllowedFileExtensions;

                OnUploaderInit(_uploader);

                // Limits must be set before this call, because pre-processing checks the file
                // against them.
                _uploader.PreProcessRequest();

                if (!_uploader.IsValidationRequest)
                    return;

                try
                {
                    _file = _uploader.GetValidatingFile();
                    OnFileUploaded(_file);
                }
                catch (Exception ex)
                {
                    // Any exception from the subclass becomes an error reply that uses its
                    // message, so a subclass rejects a file by throwing.
                    _uploader.WriteValidationError(ex.Message, _data);
                    return;
                }

                _uploader.WriteValidationOK(_data);
            }
        }

        public MvcUploader Uploader
        {
            get { return _uploader; }
        }

        public void SetServerData(string data)
        {
            _data = data;
        }
    }
}
