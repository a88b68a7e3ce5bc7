// Makes ChartWizardForm.resources beside this file: the form's missing resources as a blank
// placeholder. Each image list the form loads ("<name>.ImageStream") gets blank white images of
// its size, as many as the form's pages use (one per chart type; two per subtype: plain and
// marked), in the image list stream layout the runtime reads. Not built into the assembly; run:
//   mcs MakeResources.cs -r:System.Windows.Forms -out:/tmp/mk.exe && mono /tmp/mk.exe
using System;
using System.IO;
using System.Resources;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;

[Serializable]
class BlankImageStream : ISerializable
{
	readonly byte[] m_data;
	public BlankImageStream(int count, int size) { m_data = Data(count, size); }

	public void GetObjectData(SerializationInfo info, StreamingContext context)
	{
		info.SetType(typeof(ImageListStreamer));
		info.AddValue("Data", m_data);
	}

	/// <summary>"MSFt", then run-length pairs (count, byte) of: the list header and a white 24-bit bitmap, 4 images a row.</summary>
	static byte[] Data(int count, int size)
	{
		int cols = 4, rows = (count + cols - 1) / cols, w = cols * size, h = rows * size, stride = (w * 3 + 3) & ~3;
		MemoryStream plain = new MemoryStream();
		BinaryWriter b = new BinaryWriter(plain);
		b.Write((byte)'I'); b.Write((byte)'L'); b.Write((ushort)3);
		b.Write((ushort)count); b.Write((ushort)count); b.Write((ushort)cols); b.Write((ushort)size); b.Write((ushort)size);
		b.Write(uint.MaxValue); b.Write((ushort)0);
		for (int i = 0; i < 4; i++) b.Write((short)-1);
		b.Write((byte)'B'); b.Write((byte)'M'); b.Write(54 + stride * h); b.Write(0); b.Write(54);
		b.Write(40); b.Write(w); b.Write(h); b.Write((ushort)1); b.Write((ushort)24); b.Write(0); b.Write(0);
		b.Write(0); b.Write(0); b.Write(0); b.Write(0);
		for (int i = 0; i < stride * h; i++) b.Write((byte)255);
		b.Flush();
		MemoryStream rle = new MemoryStream();
		rle.Write(new byte[] { (byte)'M', (byte)'S', (byte)'F', (byte)'t' }, 0, 4);
		byte[] p = plain.ToArray();
		for (int i = 0; i < p.Length; )
		{
			int n = 1;
			while (i + n < p.Length && n < 255 && p[i + n] == p[i]) n++;
			rle.WriteByte((byte)n); rle.WriteByte(p[i]);
			i += n;
		}
		return rle.ToArray();
	}

	static void Main()
	{
		string[] names = { "ilChartTypes", "ilLine", "ilXY", "ilBar", "ilArea", "ilPie", "ilStock", "ilPolar" };
		int[] counts = { 7, 12, 10, 16, 8, 8, 6, 12 }, sizes = { 16, 16, 64, 16, 16, 16, 16, 16 };
		using (ResourceWriter w = new ResourceWriter(Path.Combine(Environment.CurrentDirectory, "ChartWizardForm.resources")))
			for (int i = 0; i < names.Length; i++)
			{
				MemoryStream ms = new MemoryStream();
				new BinaryFormatter().Serialize(ms, new BlankImageStream(counts[i], sizes[i]));
				w.AddResourceData(names[i] + ".ImageStream", typeof(ImageListStreamer).AssemblyQualifiedName, ms.ToArray());
			}
	}
}
