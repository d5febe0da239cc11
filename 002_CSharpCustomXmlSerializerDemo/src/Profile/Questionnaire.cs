/*
 * Models a questionnaire as plain data objects: a Questionnaire owns a Questions and a Responses
 * collection, both created with the object so they are not null unless replaced through their
 * setters. Each Response keeps the Question it answers and a list of answers, with Value as a
 * shortcut to the first one. Questions and Responses wrap CollectionBase so their indexers return
 * items already cast.
 */
using System;
using System.Collections;

namespace CSharp_CustomXmlSerializer_Demo.Profile
{
	/// <summary>
	/// A question from a questionnaire
	/// </summary>
	public class Question
	{
		private int _Identifier;
		private string _Text;
		private string _Tip;
		private QuestionTypes _Type;
		private ArrayList _Options;
		public ArrayList OtherOptions;

		public int Identifier
		{
			get { return _Identifier; }
			set { _Identifier = value; }
		}

		public string Text
		{	
			get { return _Text; }
			set { _Text = value; }
		}

		public string Tip
		{	
			get { return _Tip; }
			set { _Tip = value; }
		}

		public QuestionTypes Type
		{
			get { return _Type; }
			set { _Type = value; }
		}

		public ArrayList Options
		{
			get { return _Options; }
			set { _Options = value; }
		}

		/// <summary>
		/// Reads and writes the public OtherOptions field, so both names share one list.
		/// </summary>
		public ArrayList TestArray2
		{
			get { return OtherOptions; }
			set { OtherOptions = value; }
		}

		public string[] TestArray = new String[] { "Example of Data that Serializes but Does Not Deserialize" };
	}



	/// <summary>
	/// A questionnaire object.
	/// </summary>
	public class Questionnaire
	{
		private int _Identifier;
		private DateTime _DateCreated;
		private DateTime _DateModified;
		private QuestionnaireState _State;
		private int _ChangeCount;
		private Questions _Questions = new Questions();
		private Responses _Responses = new Responses();

		public Questions Questions
		{
			get { return _Questions; }
			set { _Questions = value; }
		}

		public Responses Responses
		{
			get { return _Responses; }
			set { _Responses = value; }
		}

		public int Identifier
		{
			get { return _Identifier; }
			set { _Identifier = value; }
		}

		/// <summary>
		/// There is no setter and nothing here assigns the field, so it keeps DateTime's default
		/// value.
		/// </summary>
		public DateTime DateCreated
		{
			get { return _DateCreated; }
		}

		public DateTime DateModified
		{
			get { return _DateModified; }
			set { _DateModified = value; }
		}

		public QuestionnaireState State
		{
			get { return _State; }
			set { _State = value; }
		}

		public int ChangeCount
		{
			get { return _ChangeCount; }
			set { _ChangeCount = value; }
		}
	}


	/// <summary>
	/// A strongly typed collection of questions.
	/// </summary>
	public class Questions : CollectionBase
	{
		public void Add(Question value)
		{
			List.Add(value);
		}

		public Question this[int index]
		{
			get { return (Question) List[index]; }
		}

		/// <summary>
		/// Compares each identifier's text to the given string, ignoring case, and returns the
		/// first match or null; "42" finds the question with Identifier 42, while "042" finds none.
		/// </summary>
		public Question this[string identifier]
		{
			get
			{
				foreach (Question question in this)
				{
					if (String.Compare(question.Identifier.ToString(), identifier, true) == 0)
					{
						return question;
					}
				}

				return null;
			}
		}

	}



	/// <summary>
	/// A response to a question
	/// </summary>
	public class Response
	{
		private ArrayList _Answers;
		private Question _Question;

		public Response(Question question)
		{
			_Answers = new ArrayList();
			_Question = question;
		}


		public ArrayList Answers
		{
			get { return _Answers; }
			set { _Answers = value; }
		}

		public string Value
		{
			get
			{
				// With no answers the result is null; otherwise the first answer must be a string
				// for the cast to succeed.
				if (_Answers.Count > 0)
				{
					return (string) _Answers[0];
				}

				return null;
			}
			// An empty list gains one answer and a longer list keeps its length, since only the
			// first slot is replaced.
			set
			{
				if (_Answers.Count > 0)
				{
					_Answers[0] = value;
				}
				else
				{
					_Answers.Add(value);
				}
			}
		}

		public Question Question
		{
			get { return _Question; }
		}
	}


	/// <summary>
	/// A strongly typed collection of question responses
	/// </summary>
	public class Responses : CollectionBase
	{
		public void Add(Response value)
		{
			List.Add(value);
		}

		public Response this[int Index]
		{
			get { return (Response) List[Index]; }
		}
	}
}
