/*
 * Bundles a viewer state with its image rotation mode and custom regions, and writes or reads the
 * viewer state as XML through XmlSerializer. Only the ViewerState part goes through the
 * serializer, in both directions. Every method that catches an exception appends its own name to
 * Source and rethrows it. A failure while deserializing therefore ends with a Source such as "...
 * -> XMLDeserialize -> readFromXMLFile".
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2
{
    using System;
    using System.IO;
    using System.Xml.Serialization;
    using BRAROZO.X4D.Controls;

    [Serializable]
    public class ViewerStateComplete
    {
        #region needed additional variables for complete serializing of the viewerstate:

        public CustomRegions CustomRegions;

        public X4DViewer.ImageRotationMode ImageRotationMode;

        public ViewerState ViewerState; 

        #endregion

        public ViewerStateComplete(ViewerState viewerstate, X4DViewer.ImageRotationMode imageRotationMode, CustomRegions customRegions)
        {
            this.ViewerState = viewerstate;
            this.ImageRotationMode = imageRotationMode;
            this.CustomRegions = customRegions;
        }

        /// <summary>
        /// Returns the deserialized state without storing it in this.ViewerState, so this
        /// instance's fields are left as they were.
        /// </summary>
        public ViewerState readFromXMLFile(string xmlFilePath)
        {
            ViewerState tmpViewerState = new ViewerState();
            
            try
            {
                using (FileStream stream = File.OpenRead(xmlFilePath))
                {
                    tmpViewerState = XMLDeserialize(stream);

                    stream.Close();
                }
            }
            catch (Exception exc)
            {
                exc.Source += " -> readFromXMLFile";
                // The bare throw rethrows the same exception, keeping its stack trace along with
                // the extended Source.
                throw;
            }

            return tmpViewerState;
        }

        public void writeToXMLFile(string xmlFilePath)
        {
            try
            {
                // File.Create creates the file, or truncates it if it already exists, so an
                // earlier file at this path is replaced.
                using (FileStream stream = File.Create(xmlFilePath))
                {
                    this.XMLSerialize(stream);

                    stream.Close();
                }
            }
            catch (Exception exc)
            {
                exc.Source += " -> writeToXMLFile";
                throw;
            }
        }

        private static ViewerState XMLDeserialize(Stream stream)
        {
            ViewerState tmpViewerState = new ViewerState();

            try
            {
                // The serializer is built for ViewerState, the same type XMLSerialize writes, so
                // files from writeToXMLFile can be read back here.
                XmlSerializer xmldeserializer = new XmlSerializer(typeof(ViewerState));
                tmpViewerState = xmldeserializer.Deserialize(stream) as ViewerState;
            }
            catch (Exception exc)
            {
                exc.Source += " -> XMLDeserialize";
                throw;
            }

            return tmpViewerState;
        }

        private void XMLSerialize(Stream stream)
        {
            try
            {
                XmlSerializer xmlserializer = new XmlSerializer(typeof(ViewerState));
                // Only this.ViewerState is written here; ImageRotationMode and CustomRegions are
                // not passed to the serializer.
                xmlserializer.Serialize(stream, this.ViewerState);
            }
            catch (Exception exc)
            {
                exc.Source += " -> XMLSerialize";
                throw;
            }
        }
    }
}
