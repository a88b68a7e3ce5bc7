/*
 * Runs the sample's Main the way a user would and checks what it prints and what files it writes.
 * Each test gets a new temp folder, made the current directory, with a stylesheet that turns an
 * article's title into an h1. WriteArticle adds an input document whose DTD requires a metadata
 * id. Run calls Main and captures everything Main writes to the console. Dispose switches back to
 * the earlier directory and deletes the folder.
 */
using System;
using System.IO;
using HowTo.Samples.XML;
using Xunit;

namespace TransformXMLSample.Tests
{
    // Runs the program's Main as a user runs it, in a folder of its own, and reads what it writes.
    public class TransformTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own folder name.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "xform-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Kept so Dispose can switch back to it.
        /// </summary>
        readonly string oldDir = Environment.CurrentDirectory;

        public TransformTests()
        {
            Directory.CreateDirectory(dir);
            // The relative names "page.xsl" and "in.xml", and the file Main writes, all resolve
            // inside this folder.
            Environment.CurrentDirectory = dir;
            File.WriteAllText("page.xsl",
                "<xsl:stylesheet version='1.0' xmlns:xsl='http://www.w3.org/1999/XSL/Transform'>" +
                "<xsl:output method='html'/><xsl:template match='/article'>" +
                "<h1><xsl:value-of select='title'/></h1></xsl:template></xsl:stylesheet>");
        }

        public void Dispose()
        {
            // Switched back first, so the folder is no longer the working directory when it is
            // deleted.
            Environment.CurrentDirectory = oldDir;
            Directory.Delete(dir, true);
        }

        static void WriteArticle(string id)
        {
            // The id goes into a single-quoted attribute exactly as given, so the caller must not
            // pass a quote character.
            File.WriteAllText("in.xml",
                "<?xml version='1.0'?>\n<!DOCTYPE article [\n<!ELEMENT article (metadata, title)>\n" +
                "<!ELEMENT metadata EMPTY>\n<!ATTLIST metadata id CDATA #REQUIRED>\n<!ELEMENT title (#PCDATA)>\n]>\n" +
                "<article><metadata id='" + id + "'/><title>Hello XSL</title></article>");
        }

        static string Run(params string[] args)
        {
            TextWriter old = Console.Out;
            StringWriter sw = new StringWriter();
            Console.SetOut(sw);
            // Console.Out is put back even if Main throws, so later tests do not write into this
            // writer.
            try { HowTo.Samples.XML.TransformXMLSample.Main(args); }
            finally { Console.SetOut(old); }
            return sw.ToString();
        }

        [Fact]
        public void WriteMakesPageNamedAfterMetadataId()
        {
            WriteArticle("art42");
            string output = Run("in.xml", "page.xsl", "w");
            Assert.DoesNotContain("Exception", output);
            // The page is named after the metadata id: id "art42" gives art42.aspx.
            Assert.Contains("<h1>Hello XSL</h1>", File.ReadAllText(Path.Combine(dir, "art42.aspx")));
        }

        [Fact]
        public void DisplayPrintsTransform()
        {
            WriteArticle("art42");
            string output = Run("in.xml", "page.xsl", "d");
            Assert.Contains("<h1>Hello XSL</h1>", output);
            Assert.DoesNotContain("Validation Error", output);
        }

        [Fact]
        public void IdOutsideFolderIsRefused()
        {
            // Resolved against the folder, "../escaped" would point into the temp folder's parent,
            // which the next lines check stays untouched.
            WriteArticle("../escaped");
            string output = Run("in.xml", "page.xsl", "w");
            Assert.Contains("does not name a file inside the output folder", output);
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(dir), "escaped.aspx")));
        }
    }
}
