/*
 * Tests that CustomXmlSerializer round-trips sample data. Each test builds a sample Question or
 * Buyer, an array, a list or a string, then writes it to text or a temp file and reads it back.
 * The result is checked value by value and, where it matters, type by type. The tests also cover a
 * German current culture, properties with no public setter, and the overwrite flag of WriteFile.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Xml;
using CSharp_CustomXmlSerializer_Demo.Profile;
using Xunit;

namespace CSharp_CustomXmlSerializer_Demo.Tests
{
	public class CustomXmlSerializerTests
	{
		/// <summary>
		/// The first question of Form1.CreateBuyer, which ArrayTest uses too.
		/// </summary>
		private static Question PriceQuestion()
		{
			Question question = new Question();
			question.Identifier = 1;
			question.Text = "Target Price Range";
			question.Type = QuestionTypes.SelectOne;
			question.Options = new ArrayList(new string[] { "$200,000 - $250,000", "$500,000 or More" });
			question.OtherOptions = new ArrayList(new object[] { "Test", 1, 1.1 });
			question.TestArray = new string[] { "Test Array 1", null, "Test Array 2" };
			return question;
		}

		private static Buyer DemoBuyer()
		{
			Buyer person = new Buyer();
			person.Identifier = 24;
			person.Name = "Jane Sample";
			person.EMailAddress = "JaneSample@homebuyers.example";
			person.PhoneNumber = "555-555-0100";
			person.Questionnaire.Questions.Add(PriceQuestion());
			Question style = new Question();
			style.Identifier = 2;
			style.Type = QuestionTypes.SelectMany;
			style.Options = new ArrayList(new string[] { "Modern", "Gothic" });
			person.Questionnaire.Questions.Add(style);
			Question requests = new Question();
			requests.Identifier = 3;
			requests.Text = "Special Requests";
			person.Questionnaire.Questions.Add(requests);
			return person;
		}

		private static void AssertSameBuyer(Buyer expected, Buyer actual)
		{
			Assert.Equal(expected.Identifier, actual.Identifier);
			Assert.Equal(expected.Name, actual.Name);
			Assert.Equal(expected.EMailAddress, actual.EMailAddress);
			Assert.Equal(expected.PhoneNumber, actual.PhoneNumber);
			Assert.Equal(expected.Questionnaire.Questions.Count, actual.Questionnaire.Questions.Count);
			for (int index = 0; index < expected.Questionnaire.Questions.Count; index++)
			{
				Question question = expected.Questionnaire.Questions[index];
				Question read = actual.Questionnaire.Questions[index];
				Assert.Equal(question.Identifier, read.Identifier);
				Assert.Equal(question.Text, read.Text);
				Assert.Equal(question.Type, read.Type);
				// Assert.Equal on an ArrayList or an array compares item by item, so order, nulls
				// and item values all have to match.
				Assert.Equal(question.Options, read.Options);
				Assert.Equal(question.OtherOptions, read.OtherOptions);
				Assert.Equal(question.TestArray, read.TestArray);
			}
		}

		private static Type TypeOf(object item)
		{
			// Maps a null item to null so that a null list entry still lines up by position when
			// types are compared.
			return item == null ? null : item.GetType();
		}

		[Fact]
		public void WriteText_ReadXml_RebuildsTheQuestionArray()
		{
			// Only one cell of the 100 is filled, so 99 null elements also have to survive the
			// round trip.
			Question[,] questions = new Question[10, 10];
			questions[1, 1] = PriceQuestion();
			CustomXmlSerializer serializer = new CustomXmlSerializer();
			StringBuilder text = serializer.WriteText(questions);

			// The serializer builds a new array instead of filling the one passed in, so only the
			// returned value holds the result.
			Question[,] read = (Question[,])serializer.ReadXml(text, questions);

			Assert.Equal(10, read.GetLength(0));
			Assert.Equal(10, read.GetLength(1));
			Assert.Equal("Target Price Range", read[1, 1].Text);
			Assert.Equal(new string[] { "Test Array 1", null, "Test Array 2" }, read[1, 1].TestArray);
			Assert.Equal(99, read.Cast<Question>().Count(question => question == null));
		}

		[Fact]
		public void WriteFile_ReadXml_ReadsTheBuyerBack()
		{
			// GetTempFileName already creates the file, so overwrite must be true;
			// FileMode.CreateNew would throw.
			string fileName = Path.GetTempFileName();
			try
			{
				Buyer person = DemoBuyer();
				CustomXmlSerializer serializer = new CustomXmlSerializer();
				serializer.WriteFile(person, fileName, true);

				Buyer read = (Buyer)serializer.ReadXml(fileName, new Buyer());

				AssertSameBuyer(person, read);
				// Each list item carries a type attribute because its declared type is object.
				// This brings 1 back as int and 1.1 as double, not as strings.
				Assert.Equal(new Type[] { typeof(string), typeof(int), typeof(double) },
					read.Questionnaire.Questions[0].OtherOptions.Cast<object>().Select(TypeOf));
				// Options was never set on the third question, so it is written with null="true"
				// and read back as null.
				Assert.Null(read.Questionnaire.Questions[2].Options);
			}
			finally
			{
				File.Delete(fileName);
			}
		}

		[Fact]
		public void Buyer_WriteXml_ReadXml_FillsANewBuyer()
		{
			Buyer person = DemoBuyer();
			StringBuilder text = new StringBuilder();
			// Goes through Buyer's own WriteXml and ReadXml instead of calling the serializer,
			// then runs the same checks.
			person.WriteXml(new XmlTextWriter(new StringWriter(text)));

			Buyer read = new Buyer();
			read.ReadXml(new XmlTextReader(new StringReader(text.ToString())));

			AssertSameBuyer(person, read);
		}

		[Fact]
		public void Arrays_KeepTheirRankLengthsAndOrder()
		{
			int[,] numbers = { { 1, 2, 3 }, { 4, 5, 6 } };
			CustomXmlSerializer serializer = new CustomXmlSerializer();

			// With a null target the type comes from the type attribute. lengths="2,3" is read,
			// and the six items are set at [0,0], [0,1], [0,2], [1,0] and so on, giving 1 to 6 in
			// place.
			object read = serializer.ReadXml(serializer.WriteText(numbers), null);

			Assert.Equal(numbers, (int[,])read);
		}

		[Fact]
		public void MixedArrayList_KeepsTypesValuesAndNullWhateverTheCulture()
		{
			ArrayList items = new ArrayList(new object[] { "Test", 1, null, 1.1, 2.5m,
				new DateTime(2024, 3, 1, 13, 5, 7, 250), QuestionTypes.SelectMany, new string[] { "a", null } });
			CustomXmlSerializer serializer = new CustomXmlSerializer();
			CultureInfo culture = Thread.CurrentThread.CurrentCulture;
			StringBuilder text;
			try
			{
				// de-DE would write 1.1 as "1,1". ToText always uses the invariant culture, so the
				// text still parses after the culture is restored.
				Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
				text = serializer.WriteText(items);
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
			}

			ArrayList read = (ArrayList)serializer.ReadXml(text, null);

			Assert.Equal(items, read);
			// Equal values alone would not show a changed type, so the types are also compared
			// position by position.
			Assert.Equal(items.Cast<object>().Select(TypeOf), read.Cast<object>().Select(TypeOf));
		}

		[Fact]
		public void ReadOnlyProperties_AreWrittenAndLeftAloneOnReading()
		{
			CustomXmlSerializer serializer = new CustomXmlSerializer();
			string text = serializer.WriteText(new Buyer()).ToString();
			Assert.Contains("<DateCreated>0001-01-01T00:00:00", text);
			// A null value writes no content, only the null attribute, so the element is
			// self-closing.
			Assert.Contains("<PreferredPlans null=\"true\" />", text);

			Buyer read = (Buyer)serializer.ReadXml(
				new StringBuilder(text.Replace("<DateCreated>0001", "<DateCreated>2001")), null);

			Assert.Equal(DateTime.MinValue, read.Questionnaire.DateCreated);
		}

		[Fact]
		public void WriteFile_ReplacesAFileOnlyWhenOverwriteIsTrue()
		{
			string fileName = Path.GetTempFileName();
			try
			{
				CustomXmlSerializer serializer = new CustomXmlSerializer();
				serializer.WriteFile("first", fileName, true);
				serializer.WriteFile("second", fileName, true);

				// With overwrite false the file is opened with FileMode.CreateNew, which throws
				// because the file exists and leaves "second" in it.
				Assert.Throws<IOException>(() => serializer.WriteFile("third", fileName, false));
				Assert.Equal("second", serializer.ReadXml(fileName, null));
			}
			finally
			{
				File.Delete(fileName);
			}
		}
	}
}
