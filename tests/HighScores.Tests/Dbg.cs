namespace HighScores.Tests { public class Dbg { [Xunit.Fact] public void D() {
 System.Console.WriteLine("A " + System.Configuration.ConfigurationManager.AppSettings.Count);
 using (new ServiceTests.Servers()) System.Console.WriteLine("B " + System.Configuration.ConfigurationManager.AppSettings.Count);
 System.Console.WriteLine("C " + System.Configuration.ConfigurationManager.AppSettings.Count);
}}}
