/*
 * Builds sample objects and round-trips them through XML when the form is constructed, before
 * Main's message loop shows it. A 10×10 Question array goes first to text and back. A Buyer is
 * then built, saved to Example.xml, loaded again with CustomXmlSerializer and saved again. Finally
 * it is written through its own WriteXml into a string and read back into a fresh Buyer. Message
 * boxes mark each stage. GetBuyer and SaveBuyer share one file path, so a save must come before a
 * load.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using CSharp_CustomXmlSerializer_Demo;
using CSharp_CustomXmlSerializer_Demo.Profile;
using System.IO;
using System.Xml;

namespace CSharp_CustomXmlSerializer_Demo
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components = null;

        public Form1()
        {
            InitializeComponent();

            // Runs on its own before the Buyer steps, so its message box appears first.
            ArrayTest();

            Buyer Person = CreateBuyer();
            // Writes the freshly built Buyer to Example.xml so that GetBuyer below has a file to
            // load.
            SaveBuyer(Person);
            Person.Questionnaire.Questions[0].TestArray = new string[0];

            //Custom Serialization
            Person = GetBuyer();
            SaveBuyer(Person);

            MessageBox.Show(this, "Begin Serialization");
            // The StringBuilder backs the StringWriter, so the text produced by WriteXml ends up
            // in sb, where it can be shown and read again.
            StringBuilder sb = new StringBuilder();
            StringWriter sw = new StringWriter(sb);
            XmlTextWriter xtw = new XmlTextWriter(sw);
            
            Person.WriteXml(xtw);
            MessageBox.Show(this, sb.ToString(), "Serialization Completed");

            MessageBox.Show(this, "Begin Deserialization");
            // A new Buyer is used so that the values present after ReadXml come from the XML text,
            // not from the object that was written.
            Person = new Buyer();
            StringReader sr = new StringReader(sb.ToString());
            XmlTextReader xtr = new XmlTextReader(sr);
            Person.ReadXml(xtr);
            MessageBox.Show(this, "Deserialization Completed");
        }

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
            //
            // Form1
            //
            this.components = new System.ComponentModel.Container();
            this.Size = new System.Drawing.Size(300,300);
            this.Text = "Form1";
		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}
	
		private Buyer CreateBuyer()
		{
			Buyer Person = new Buyer();
			Person.Identifier = 24;
			Person.Name = "Jane Sample";
			Person.EMailAddress = "JaneSample@homebuyers.example";
			Person.PhoneNumber = "555-555-0100";

			Question OptionsQuestion = new Question();
			OptionsQuestion.Identifier = 1;
			OptionsQuestion.Text = "Target Price Range";
			OptionsQuestion.Tip = "Select the price range that you are able/willing to pay for a new home";
			OptionsQuestion.Type= QuestionTypes.SelectOne;
			OptionsQuestion.Options = new ArrayList();
			OptionsQuestion.Options.Add("$200,000 - $250,000");
			OptionsQuestion.Options.Add("$250,000 - $300,000");
			OptionsQuestion.Options.Add("$300,000 - $500,000");
			OptionsQuestion.Options.Add("$500,000 or More");
            OptionsQuestion.OtherOptions = new ArrayList();
            OptionsQuestion.OtherOptions.Add("Test");
            // Mixes a string, an int and a double in one ArrayList, giving the serializer elements
            // of several types.
            OptionsQuestion.OtherOptions.Add(1);
            OptionsQuestion.OtherOptions.Add(1.1);
            // Index 1 is never assigned and stays null, so the array has a gap between its two
            // strings.
            OptionsQuestion.TestArray = new string[3];
            OptionsQuestion.TestArray[0] = "Test Array 1";
            OptionsQuestion.TestArray[2] = "Test Array 2";
			Person.Questionnaire.Questions.Add(OptionsQuestion);


			Question ACheckBoxQuestion = new Question();
			ACheckBoxQuestion.Identifier = 2;
			ACheckBoxQuestion.Text = "Building Style";
			ACheckBoxQuestion.Tip = "Identify the styles that you like";
			ACheckBoxQuestion.Type = QuestionTypes.SelectMany;
			ACheckBoxQuestion.Options = new ArrayList();
			ACheckBoxQuestion.Options.Add("Modern");
			ACheckBoxQuestion.Options.Add("Gothic");
			ACheckBoxQuestion.Options.Add("European");
			ACheckBoxQuestion.Options.Add("Spanish");
			ACheckBoxQuestion.Options.Add("Colonial");
			Person.Questionnaire.Questions.Add(ACheckBoxQuestion);


			Question AnEditQuestion = new Question();
			AnEditQuestion.Identifier = 3;
			AnEditQuestion.Text = "Special Requests";
			AnEditQuestion.Tip = "Document any additional needs/wants that we should consider";
			AnEditQuestion.Type = QuestionTypes.Text;
			// Options and OtherOptions are not assigned for this text question.
			Person.Questionnaire.Questions.Add(AnEditQuestion);

			return Person;
		}
	
		private Buyer GetBuyer()
		{
			Buyer Person = new Buyer();
			// Without the file this method returns a new empty Buyer; the path joins the current
			// directory and the file name with a backslash.
			if (File.Exists(Environment.CurrentDirectory + @"\Example.xml"))
			{
                CustomXmlSerializer xs = new CustomXmlSerializer();
                Person = (Buyer)xs.ReadXml(Environment.CurrentDirectory + @"\Example.xml", Person);
			}
			return Person;
		}

		private void SaveBuyer(Buyer Person)
		{
            CustomXmlSerializer xs = new CustomXmlSerializer();
            xs.WriteFile(Person, Environment.CurrentDirectory + @"\Example.xml", true);
		}

        private void ArrayTest()
        {
            const int iMax = 10;
            const int jMax = 10;
            // Only element [1, 1] is filled below; the other 99 stay null, so the array is mostly
            // empty.
            Question[,] Questions = new Question[iMax, jMax];

            Question OptionsQuestion = new Question();
            OptionsQuestion.Identifier = 1;
            OptionsQuestion.Text = "Target Price Range";
            OptionsQuestion.Tip = "Select the price range that you are able/willing to pay for a new home";
            OptionsQuestion.Type = QuestionTypes.SelectOne;
            OptionsQuestion.Options = new ArrayList();
            OptionsQuestion.Options.Add("$200,000 - $250,000");
            OptionsQuestion.Options.Add("$250,000 - $300,000");
            OptionsQuestion.Options.Add("$300,000 - $500,000");
            OptionsQuestion.Options.Add("$500,000 or More");
            OptionsQuestion.OtherOptions = new ArrayList();
            OptionsQuestion.OtherOptions.Add("Test");
            OptionsQuestion.OtherOptions.Add(1);
            OptionsQuestion.OtherOptions.Add(1.1);
            OptionsQuestion.TestArray = new string[2];
            OptionsQuestion.TestArray[0] = "Test Array 1";
            OptionsQuestion.TestArray[1] = "Test Array 2";
            Questions[1, 1] = OptionsQuestion;

            CustomXmlSerializer xs = new CustomXmlSerializer();
            // Serializes the array into a StringBuilder, which is shown and then passed straight
            // back to ReadXml together with the original array.
            StringBuilder sb = xs.WriteText(Questions);
            MessageBox.Show(sb.ToString());
            Array q = (Array)xs.ReadXml(sb, Questions);
        }
	}
}
