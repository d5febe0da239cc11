using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;

namespace CSharp_CustomXmlSerializer_Demo
{
	/// <summary>
	/// Writes an object graph as XML and reads it back by reflection: an object as its public instance
	/// fields and public readable properties that take no index, an IList as its items, an array of any
	/// rank as its lengths and items, simple values as culture-invariant text, and null marked in its
	/// place. A value's type is written wherever it is not the declared type. A class's own
	/// IXmlSerializable methods are never called, so Buyer can hand itself in from its own.
	/// </summary>
	public class CustomXmlSerializer
	{
		private const BindingFlags Members = BindingFlags.Public | BindingFlags.Instance;

		#region Writing

		public StringBuilder WriteText(object obj)
		{
			StringBuilder text = new StringBuilder();
			XmlTextWriter writer = new XmlTextWriter(new StringWriter(text));
			writer.Formatting = Formatting.Indented;
			WriteXml(obj, writer);
			return text;
		}

		/// <summary>
		/// With overwrite false an existing file is left as it is and an IOException is thrown.
		/// </summary>
		public void WriteFile(object obj, string fileName, bool overwrite)
		{
			using (FileStream stream = new FileStream(fileName, overwrite ? FileMode.Create : FileMode.CreateNew))
			{
				XmlTextWriter writer = new XmlTextWriter(stream, Encoding.UTF8);
				writer.Formatting = Formatting.Indented;
				writer.WriteStartDocument();
				WriteXml(obj, writer);
			}
		}

		/// <summary>
		/// Writes obj as one element named after its type.
		/// </summary>
		public void WriteXml(object obj, XmlWriter writer)
		{
			string elementName = XmlConvert.EncodeLocalName((obj == null ? typeof(object) : obj.GetType()).Name);
			WriteValue(writer, elementName, obj, typeof(object));
			writer.Flush();
		}

		private void WriteValue(XmlWriter writer, string name, object value, Type declaredType)
		{
			writer.WriteStartElement(name);
			if (value == null)
			{
				writer.WriteAttributeString("null", "true");
			}
			else
			{
				Type valueType = value.GetType();
				if (valueType != declaredType) writer.WriteAttributeString("type", valueType.FullName);

				if (value is Array)
				{
					Array items = (Array)value;
					string[] lengths = new string[items.Rank];
					for (int dimension = 0; dimension < items.Rank; dimension++)
					{
						lengths[dimension] = items.GetLength(dimension).ToString(CultureInfo.InvariantCulture);
					}
					writer.WriteAttributeString("lengths", string.Join(",", lengths));
					// foreach visits the items with the last index changing fastest, as ReadArray sets them.
					foreach (object item in items)
					{
						WriteValue(writer, "Item", item, valueType.GetElementType());
					}
				}
				else if (value is IList)
				{
					foreach (object item in (IList)value)
					{
						WriteValue(writer, "Item", item, typeof(object));
					}
				}
				else if (IsSimple(valueType))
				{
					writer.WriteString(ToText(value));
				}
				else
				{
					foreach (FieldInfo field in valueType.GetFields(Members))
					{
						WriteValue(writer, field.Name, field.GetValue(value), field.FieldType);
					}
					foreach (PropertyInfo member in valueType.GetProperties(Members))
					{
						if (member.GetGetMethod() != null && member.GetIndexParameters().Length == 0)
						{
							WriteValue(writer, member.Name, member.GetValue(value, null), member.PropertyType);
						}
					}
				}
			}
			writer.WriteEndElement();
		}

		#endregion

		#region Reading

		public object ReadXml(StringBuilder xml, object obj)
		{
			return ReadXml(new XmlTextReader(new StringReader(xml.ToString())), obj);
		}

		public object ReadXml(string fileName, object obj)
		{
			using (FileStream stream = File.OpenRead(fileName))
			{
				return ReadXml(new XmlTextReader(stream), obj);
			}
		}

		/// <summary>
		/// Reads one element and fills obj from it, or a new instance where obj is null. An array
		/// is rebuilt from the XML, so the caller must use the returned value.
		/// </summary>
		public object ReadXml(XmlReader reader, object obj)
		{
			XmlDocument document = new XmlDocument();
			document.PreserveWhitespace = true;
			reader.MoveToContent();
			return ReadValue((XmlElement)document.ReadNode(reader), typeof(object), obj);
		}

		private object ReadValue(XmlElement element, Type declaredType, object target)
		{
			if (element.GetAttribute("null") == "true") return null;
			Type valueType = declaredType;
			if (element.HasAttribute("type")) valueType = FindType(element.GetAttribute("type"));

			if (valueType.IsArray) return ReadArray(element, valueType.GetElementType());
			if (IsSimple(valueType)) return FromText(element.InnerText, valueType);
			if (target == null) target = Activator.CreateInstance(valueType);
			foreach (XmlElement child in element.SelectNodes("*"))
			{
				if (target is IList)
				{
					((IList)target).Add(ReadValue(child, typeof(object), null));
				}
				else
				{
					ReadMember(target, child);
				}
			}
			return target;
		}

		/// <summary>
		/// Sets the field or property named by the element. A read-only property is left alone.
		/// </summary>
		private void ReadMember(object target, XmlElement element)
		{
			FieldInfo field = target.GetType().GetField(element.Name, Members);
			if (field != null)
			{
				field.SetValue(target, ReadValue(element, field.FieldType, null));
				return;
			}
			PropertyInfo member = target.GetType().GetProperty(element.Name, Members);
			if (member != null && member.GetSetMethod() != null)
			{
				member.SetValue(target, ReadValue(element, member.PropertyType, null), null);
			}
		}

		private Array ReadArray(XmlElement element, Type elementType)
		{
			int[] lengths = Array.ConvertAll(element.GetAttribute("lengths").Split(','),
				length => int.Parse(length, CultureInfo.InvariantCulture));
			Array items = Array.CreateInstance(elementType, lengths);
			int[] indices = new int[lengths.Length];
			foreach (XmlElement child in element.SelectNodes("*"))
			{
				items.SetValue(ReadValue(child, elementType, null), indices);
				for (int dimension = lengths.Length - 1; dimension >= 0; dimension--)
				{
					indices[dimension]++;
					if (indices[dimension] < lengths[dimension]) break;
					indices[dimension] = 0;
				}
			}
			return items;
		}

		/// <summary>
		/// Finds a type written by its full name in the assemblies that are loaded.
		/// </summary>
		private static Type FindType(string name)
		{
			foreach (Assembly loaded in AppDomain.CurrentDomain.GetAssemblies())
			{
				Type found = loaded.GetType(name);
				if (found != null) return found;
			}
			return Type.GetType(name, true);
		}

		#endregion

		#region Simple Values

		private static bool IsSimple(Type type)
		{
			return type.IsPrimitive || type.IsEnum || type == typeof(string) ||
				type == typeof(decimal) || type == typeof(DateTime);
		}

		private static string ToText(object value)
		{
			if (value is DateTime) return ((DateTime)value).ToString("o", CultureInfo.InvariantCulture);
			if (value is double || value is float)
			{
				return ((IFormattable)value).ToString("R", CultureInfo.InvariantCulture);
			}
			return Convert.ToString(value, CultureInfo.InvariantCulture);
		}

		private static object FromText(string text, Type type)
		{
			if (type.IsEnum) return Enum.Parse(type, text);
			if (type == typeof(DateTime)) return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
			return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
		}

		#endregion
	}
}
