/*
 * Checks the authors query of the data web service through its client proxy, against a fresh pair
 * of servers for each test. It covers the column names and rows returned, and the SOAP fault the
 * proxy raises when the database has been stopped first.
 */
using System.Data;
using System.Linq;
using System.Web.Services.Protocols;
using PdaClient.PdaData;
using ServiceTests;
using Xunit;

namespace PdaData.Tests
{
    // Calls the PdaData service (004) through the client proxy (010), as PdaClient does, on the site and
    // the SQL Server stand-in that each test starts.
    public class PdaWSTests : System.IDisposable
    {
        readonly Servers servers = new Servers();

        public void Dispose() { servers.Dispose(); }

        [Fact]
        public void GetAuthorsReturnsTheAuthorsOfPubs()
        {
            DataTable t = new PdaWS().GetAuthors().Tables["Authors"];

            Assert.Equal(new[] { "au_id", "au_fname", "au_lname" }, t.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(new[] { "172-32-1176 Johnson White", "213-46-8915 Marjorie Green", "238-95-7766 Cheryl Carson",
                "267-41-2394 Michael O'Leary", "274-80-9391 Dean Straight" },
                t.Rows.Cast<DataRow>().Select(r => r[0] + " " + r[1] + " " + r[2]));
        }

        [Fact]
        public void GetAuthorsWithTheDatabaseDownReturnsTheSqlErrorAsSoapFault()
        {
            Servers.Run("SqlServer/stop.sh");

            SoapException e = Assert.Throws<SoapException>(() => new PdaWS().GetAuthors());
            // The fault message carries the server's exception type, so the SQL error reaches the
            // client inside the SOAP fault.
            Assert.Contains("Server was unable to process request. ---> System.Data.SqlClient.SqlException", e.Message);
        }
    }
}
