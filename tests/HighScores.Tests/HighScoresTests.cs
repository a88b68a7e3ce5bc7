/*
 * Exercises the high-score web service through its generated proxy, and the form menu that reads
 * it, against the servers started by a fresh Servers object and stopped in Dispose. The service
 * tests write scores with SetScore and read them back with GetScores to check their order, the
 * ten-row cap and the cut initials. The form tests reach Form1's private menu item and list
 * through reflection and click the menu. The last test stops the web host first and uses a polling
 * timer to catch the message box the form then shows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using HighScores;
using HighScores.ScoreService;
using ServiceTests;
using Xunit;

namespace HighScores.Tests
{
    // The Scores service (029) through HighScores' proxy (013), and HighScores' menu, on the site and the
    // SQL Server stand-in that each test starts.
    public class HighScoresTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test starts its own servers here and
        /// stops them in Dispose.
        /// </summary>
        readonly Servers servers = new Servers();

        public void Dispose() { servers.Dispose(); }

        /// <summary>
        /// Joins columns 1 to 3 of a score row with spaces (initials, score, delegate id, as the
        /// assertions read them); column 0 is skipped and column 4 holds the date.
        /// </summary>
        static string Line(DataRow r) { return r[1] + " " + r[2] + " " + r[3]; }

        [Fact]
        public void SetScoreThenGetScoresShowsTheScoresLongestFirst()
        {
            Scores s = new Scores();
            s.SetScore("Ann", "Lee", "AL", 42, "d-1");
            s.SetScore("Bob", "Ray", "BR", 77, "d-2");
            s.SetScore("Cy", "Day", "CDXX", 15, "d-3");

            DataTable t = s.GetScores().Tables["SnakeScores"];

            // Initials are cut to the three characters of @Initials.
            Assert.Equal(new[] { "BR 77 d-2", "AL 42 d-1", "CDX 15 d-3" }, t.Rows.Cast<DataRow>().Select(Line));
            Assert.Equal(DateTime.Today, t.Rows[0][4]);
        }

        [Fact]
        public void GetScoresReturnsTheTopTenOnly()
        {
            Scores s = new Scores();
            for (int i = 1; i <= 12; i++) s.SetScore("F", "L", "P" + i, i * 10, "d");

            // Range(3, 10) yields 3..12, and reversed it gives "P12 120 d" first and "P3 30 d"
            // last: the ten highest of the twelve scores, highest first.
            Assert.Equal(Enumerable.Range(3, 10).Reverse().Select(i => "P" + i + " " + i * 10 + " d"),
                s.GetScores().Tables[0].Rows.Cast<DataRow>().Select(Line));
        }

        /// <summary>
        /// GetField returns null for a wrong name, so a misspelt field ends in a
        /// NullReferenceException here, not a clear failure.
        /// </summary>
        static T Field<T>(Form1 f, string name)
        {
            return (T)typeof(Form1).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
        }

        [Fact]
        public void GetScoresMenuFillsTheListAndSelectsTheFirst()
        {
            new Scores().SetScore("Ann", "Lee", "AL", 42, "d-1");
            new Scores().SetScore("Bob", "Ray", "BR", 77, "d-2");
            using (Form1 f = new Form1())
            {
                f.Show();
                Field<MenuItem>(f, "menuItem1").PerformClick();

                ListViewSP list = Field<ListViewSP>(f, "listViewScores");
                // Each item's fields are joined. The detail and delegate texts carry "Length" and
                // "Delegate" prefixes, and the date uses the current culture's short format.
                Assert.Equal(new[] { "BR Length 77 Delegate d-2 " + DateTime.Today.ToShortDateString(), "AL Length 42 Delegate d-1 " + DateTime.Today.ToShortDateString() },
                    list.Items.Cast<ScoreItem>().Select(i => i.title + " " + i.detail + " " + i.delegateId + " " + i.date));
                Assert.Equal(0, list.SelectedIndex);
            }
        }

        [Fact]
        public void GetScoresMenuWithTheServiceDownShowsWebServiceError()
        {
            Servers.Run("AspNetHost/stop.sh");
            var boxes = new List<string>();
            // A WinForms timer ticks only while a message loop runs, and the modal message box
            // runs one. Every 20 ms the tick records the box's caption and closes it, which lets
            // PerformClick return.
            using (var closer = new Timer { Interval = 20 })
            using (Form1 f = new Form1())
            {
                closer.Tick += delegate
                {
                    Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.GetType().Name == "MessageBoxForm");
                    if (box != null) { boxes.Add(box.Text); box.Close(); }
                };
                closer.Start();
                f.Show();
                Field<MenuItem>(f, "menuItem1").PerformClick();
            }
            // Exactly one box must have appeared, and it must have this caption.
            Assert.Equal(new[] { "Web service error" }, boxes);
        }
    }
}
