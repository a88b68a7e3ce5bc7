/*
 * Validates an XML file against its DTD, then applies an XSL stylesheet to it, either saving the
 * result as an .aspx file named after the document's metadata id or printing it to the console.
 * Main picks the mode from the third argument and always validates before transforming. Write and
 * Display share one XslTransform, resolver and console writer, held as instance fields.
 */
using System;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Xml.Schema;
using System.Net;
using System.IO;

namespace HowTo.Samples.XML
{
    public class TransformXMLSample{
	 const string docresult ="newfile.aspx";
        public static void Main(string[] args) {
	  try{
	    TransformXMLSample tfmApp = new TransformXMLSample();
	    string[] writefileargs;
	    string[] writeconsoleargs;
	    // Too few arguments throw here and land in the catch below, which prints usage. A third
	    // argument other than w or d does nothing.
	    if(args[2] == "w")
	    {
	      writefileargs = new string[]{args[0],args[1],docresult};
	      tfmApp.Validate(args[0]);
	      tfmApp.Write(writefileargs);
	    }
	    else if(args[2] == "d"){
	      writeconsoleargs = new string[]{args[0],args[1]};
	      tfmApp.Validate(args[0]);
	      tfmApp.Display(writeconsoleargs);
	    }
          }
	  catch(Exception exception)
          {
	      Console.WriteLine("Usage: xmlfile.xml xslfile.xsl w|d");
	      Console.WriteLine("w to write to file, d to display");
              Console.WriteLine();
	      Console.WriteLine("Exception: {0}",exception.ToString());
          }
       }

	  public void Write(string[] args){
	    try{
	      XmlDocument doc = new XmlDocument();
              doc.Load(args[0]);
              XmlNode articlenount;
              XmlElement root = doc.DocumentElement;
              // If the root has no metadata child, the result is null and the next line throws,
              // which the catch reports.
              articlenount = root.SelectSingleNode("metadata");
              string articleid = articlenount.Attributes["id"].Value.ToString();
	      resolver.Credentials = CredentialCache.DefaultCredentials;
	      myXslTransform.Load(args[1]);
	      myXslTransform.Transform(args[0],OutputPath(articleid),resolver);
              }
	    catch(Exception exception)
	    {
	       Console.WriteLine("Exception: {0}", exception.ToString());
	    }
          }

	  /// <summary>
	  /// Keeps the output file inside the current folder. From /work, id a1 gives /work/a1.aspx,
	  /// while ../x resolves to /x, fails the case-insensitive prefix test and throws. The trailing
	  /// separator stops /work2 from passing as a match for /work.
	  /// </summary>
	  private static string OutputPath(string articleid){
	    string baseDir = Path.GetFullPath(".");
	    if(!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
	      baseDir += Path.DirectorySeparatorChar;
	    string fullPath = Path.GetFullPath(Path.Combine(baseDir, articleid + ".aspx"));
	    if(fullPath.Length <= baseDir.Length || String.Compare(fullPath, 0, baseDir, 0, baseDir.Length, true) != 0)
	      throw new ArgumentException("Article id does not name a file inside the output folder: " + articleid);
	    return fullPath;
	  }

	  public void Display(string[] args){
	    try{
	      XPathDocument doc = new XPathDocument(args[0]);
              resolver.Credentials = CredentialCache.DefaultCredentials;
	      XPathNavigator nav = doc.CreateNavigator();
              myXslTransform.Load(args[1]);
	      // No stylesheet parameters are passed, and output goes to the shared console writer.
	      myXslTransform.Transform(nav,null,writer,resolver);
	    }
	    catch(Exception exception){
	      Console.WriteLine("Exception: {0}", exception.ToString());
	    }
	  }

        public void Validate(String xmlfile)
        {
          XmlTextReader txtreader = new XmlTextReader (xmlfile);
          XmlValidatingReader reader = new XmlValidatingReader(txtreader);
          // Set the validation event handler
          reader.ValidationType = ValidationType.DTD;
          // The handler only prints, so an invalid document still goes on to be transformed.
          reader.ValidationEventHandler += new ValidationEventHandler (ValidationHandler);

          // Read XML data
          while (reader.Read()){}
        }

        // Display any validation errors.
        public static void ValidationHandler(object sender, ValidationEventArgs args)
        {
          Console.WriteLine("*** Validation Error ***");
          Console.WriteLine("\tSeverity: {0}", args.Severity);
          Console.WriteLine("\tMessage:  {0}",  args.Message);
        }

	 XslTransform myXslTransform = new XslTransform();
 	 XmlUrlResolver resolver = new XmlUrlResolver();
	 XmlWriter writer = new XmlTextWriter(Console.Out);
 }
}
