namespace RTE.Converters.Pdf
{
    /// <summary>
    /// Class that represents an optional content configuration dictionary, which sets the name, creator,
    /// base state and the ON/OFF states of optional content groups.
    /// </summary>
    public class OptionalContentConfiguration : PdfDictionary
    {
        #region properties
        /// <summary>
        /// the name of the configuration, to be displayed in a user interface.
        /// </summary>
        public string Name
        {
            // Only a PdfString is returned. Any other stored type reads back as empty.
            get 
            { 
                if(this["Name"] is PdfString)
                    return (this["Name"]as PdfString).Value;
                return string.Empty;
            }
            set { this["Name"] = new PdfString(value); }
        }
        /// <summary>
        /// the name of the application or feature that created this configuration, to be displayed in a user interface.
        /// </summary>
        public string Creator
        {
            get
            {
                if (this["Creator"] is PdfString)
                    return (this["Creator"] as PdfString).Value;
                return string.Empty;
            }
            set { this["Creator"] = new PdfString(value); }
        }
        /// <summary>
        /// used to establish the initial visibility state of optional content group.
        /// possible value 'ON' or 'OFF'
        /// </summary>
        public string BaseState
        {
            get
            {
                // Only ON or OFF should be written. The value is stored as a name and is not
                // validated.
                if (this["BaseState"] is PdfName)
                    return (this["BaseState"] as PdfName).Value;
                return string.Empty;
            }
            set { this["BaseState"] = new PdfName(value); }
        }

        /// <summary>
        /// array of all the OCGs in the document. Any optional content groups not included in this array and not in the OFF array
        /// shall be set to the initial state specified by the BaseState value.
        /// array of indirect OCG OCProperties.OCGs
        /// </summary>
        public PdfArray ON
        {
            // Reading ON, OFF or Usages creates and stores an empty array when one is absent, so a
            // read alone adds the key to the output.
            get
            {
                if(this["ON"] is PdfArray)
                return this["ON"] as PdfArray;
                
                PdfArray arr = new PdfArray();
                this["ON"] = arr;
                return arr;
            }
            // Assigning null leaves the key null, and the next read then replaces it with a new
            // array.
            set { this["ON"] = value; }
        }

        /// <summary>
        /// array of all the OCGs to be set to the OFF state when this configuration is applied. Any optional content
        /// groups not included in this array and not in the ON array shall be set to the initial state specified by the BaseState value.
        /// array of indirect OCG OCProperties.OCGs
        /// </summary>
        public PdfArray OFF
        {
            get 
            {
                if (this["OFF"] is PdfArray)
                    return this["OFF"] as PdfArray;

                PdfArray arr = new PdfArray();
                this["OFF"] = arr;
                return arr;
            }
            set { this["OFF"] = value; }
        }

        /// <summary>
        /// optional OC usage dictionary values
        /// </summary>
        public PdfArray Usages
        {
            // This property maps to the "AS" key.
            get
            {
                if (this["AS"] is PdfArray)
                    return this["AS"] as PdfArray;

                PdfArray arr = new PdfArray();
                this["AS"] = arr;
                return arr;
            }
            set { this["AS"] = value; }
        }        
        #endregion
    }
}
