/*
 * Turns one score DataRow into four display strings by column position, with column 4 shown as a
 * short date.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace HighScores
{
	class ScoreItem
	{
		public string title;
		public string delegateId;
		public string detail;
		public string date;
		public ScoreItem(DataRow dr)
		{
			title = dr[1].ToString();
			delegateId = "Delegate "+dr[3].ToString();
			detail = "Length "+dr[2].ToString();
			date = ((DateTime)dr[4]).Date.ToShortDateString();
		}
	}
}
