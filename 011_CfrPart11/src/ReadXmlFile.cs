/*
 * Manage reading of xml file.
 */

using System.Xml;

namespace CfrPart11
{
    ///<summary>
    ///   Reads a specified xml file
    ///</summary>
    static class ReadXmlFile
    {
        #region Internal Methods

        ///<summary>
        ///   Gets the value of the required node in the specified xml file
        ///</summary> 
        internal static string GetSingleNodeValue( 
            string sourceFile, 
            string nodeName )
        {
            // Stays empty when no matching element is found, the file is missing or the XML is
            // malformed.
            string nodeValue = string.Empty;

            XmlTextReader reader = new XmlTextReader( sourceFile );

            try
            {
                reader.WhitespaceHandling = WhitespaceHandling.None;
                // Clearing the resolver stops the reader from fetching external resources such as
                // DTDs.
                reader.XmlResolver = null;

                // The scan keeps going after a match, so the last matching element wins: two
                // elements holding "a" then "b" give "b".
                while( reader.Read( ) )
                {
                    if( reader.NodeType == XmlNodeType.Element &&
                        reader.Name == nodeName )
                    {
                        nodeValue = GetElementValue( reader );
                        // Moves the reader past the remainder of the matched node before the scan
                        // resumes.
                        reader.Skip( );
                    }
                }
            }
            catch( XmlException )
            {
            }
            catch( System.IO.FileNotFoundException )
            {
            }
            finally
            {
                // The reader is closed even after a parse error, and any value found before that
                // error is still returned.
                reader.Close( );
            }

            return nodeValue;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Returns the first text read after the current element, even from a nested child:
        /// &lt;A&gt;&lt;B&gt;x&lt;/B&gt;&lt;/A&gt; gives "x". An end tag reached first gives empty.
        /// </summary>
        private static string GetElementValue(
            XmlReader reader )
        {
            while( reader.Read( ) )
            {
                if( reader.NodeType == XmlNodeType.Text )
                {
                    string value = reader.Value;

                    reader.Skip( );

                    // return the info.
                    return value;
                }
                if( reader.NodeType == XmlNodeType.EndElement )
                {
                    return string.Empty;
                }
            }

            // The input ended before any text or end tag was read.
            return string.Empty;
        }

        #endregion
    }
}
