// Stands in for the ADO interop types (namespace ADODB) that CDO hands out: Stream (the bytes of a body part: Size,
// SaveToFile), Fields/Field (the fields of a CDO configuration), SaveOptionsEnum.
using System.Collections;
using System.IO;

namespace ADODB
{
	public enum SaveOptionsEnum
	{
		adSaveCreateOverWrite = 2
	}

	public interface Stream
	{
		int Size { get; }
		void SaveToFile(string FileName, SaveOptionsEnum Options);
	}

	public interface Fields
	{
		Field this[object Index] { get; }
		void Update();
	}

	public interface Field
	{
		object Value { get; set; }
	}

	public class StreamClass : Stream
	{
		byte[] data;

		internal StreamClass(byte[] data)
		{
			this.data = data;
		}

		public int Size
		{
			get { return data.Length; }
		}

		public void SaveToFile(string FileName, SaveOptionsEnum Options)
		{
			using (FileStream file = new FileStream(FileName, FileMode.Create, FileAccess.Write))
				file.Write(data, 0, data.Length);
		}
	}

	// Field values take effect (Saved) at Update, as in ADO.
	class FieldsClass : Fields
	{
		Hashtable fields = new Hashtable();

		public Field this[object Index]
		{
			get
			{
				if (fields[Index] == null)
					fields[Index] = new FieldClass();
				return (Field) fields[Index];
			}
		}

		public void Update()
		{
			foreach (FieldClass field in fields.Values)
				field.Saved = field.Value;
		}

		internal object Saved(string name)
		{
			FieldClass field = (FieldClass) fields[name];
			return field == null ? null : field.Saved;
		}
	}

	class FieldClass : Field
	{
		internal object Saved;

		public object Value { get; set; }
	}
}
