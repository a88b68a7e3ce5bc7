using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Services;

namespace SnakeScores
{
    /// <summary>
    /// Web service that stores and returns snake game scores.
    /// </summary>
    [WebService(Namespace = "http://snakelab/")]
    public class Scores : System.Web.Services.WebService
    {
        protected string conn = "server=(local);database=SnakeLab;uid=Snake;pwd=YOUR_PASSWORD";		// database connection string
        private System.ComponentModel.IContainer components = null;

        //  Constructor.
        public Scores()
        {
            InitializeComponent();
        }

        #region Component Designer generated code
        //Required by the Web Services Designer 
        //Do not modify the following code
        private void InitializeComponent()
        {
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Store a score for the specified player.
        /// </summary>
        [WebMethod]
        public void SetScore(string firstName, string lastName, string initials, int snakeLength, string delegateID)
        {
            SqlConnection sqlConn;
            SqlCommand spInsertScore;

            //  Open a connection to the server.
            sqlConn = new SqlConnection(conn);
            // firstName and lastName are accepted but never passed to the procedure, so only the
            // initials, length and delegate ID are stored.
            spInsertScore = new SqlCommand("spInsertScore", sqlConn);
            spInsertScore.CommandType = CommandType.StoredProcedure;
            // The size 3 caps @Initials at three characters; a longer string is cut to the
            // parameter size before it reaches the procedure.
            spInsertScore.Parameters.Add("@Initials", SqlDbType.NVarChar, 3).Value = initials;
            spInsertScore.Parameters.Add("@SnakeLength", SqlDbType.Int).Value = snakeLength;
            spInsertScore.Parameters.Add("@DelegateId", SqlDbType.NVarChar, 50).Value = delegateID;
            // DateTime.Today has no time part, so every score from the same local day carries the
            // same date.
            spInsertScore.Parameters.Add("@DateScored", SqlDbType.DateTime).Value = DateTime.Today;

            sqlConn.Open();
            // If this throws, the Close below is skipped and the connection stays open.
            spInsertScore.ExecuteNonQuery();
            sqlConn.Close();
        }

        /// <summary>
        /// Load the top ten scores.
        /// </summary>
        [WebMethod]
        public DataSet GetScores()
        {
            // Create ADO.NET objects.
            SqlConnection sqlConn = new SqlConnection(conn);
            SqlCommand spTopTenScores = new SqlCommand("spTopTenScores", sqlConn);
            spTopTenScores.CommandType = CommandType.StoredProcedure;
            SqlDataAdapter scoresDataAdapter = new SqlDataAdapter(spTopTenScores);
            DataSet scoresDataSet = new DataSet();

            // Use a DataAdapter to pull the data.
            scoresDataAdapter.Fill(scoresDataSet, "SnakeScores");
            // Fill opens and closes a closed connection itself, so the connection is already
            // closed here and this call has no further effect.
            sqlConn.Close();

            // The rows sit in a table named "SnakeScores", which is the name callers see in the
            // returned DataSet.
            return scoresDataSet;
        }

    }
}
