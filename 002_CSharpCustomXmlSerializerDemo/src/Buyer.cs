using System.Xml;
using System.Xml.Serialization;
using CSharp_CustomXmlSerializer_Demo.Profile;

namespace CSharp_CustomXmlSerializer_Demo
{
	/// <summary>
	/// The <c>Buyer</c> class is used to hold a single user's profile information.
	/// </summary>
	public class Buyer : IXmlSerializable
	{
		private int _Identifier;
		private string _Name;
		private string _Email;
		private string _Phone;
		private Questionnaire _Questionnaire;
	

		/// <summary>
		/// Gets and sets the buyer user's identifier (internal, unique identifier). 
		/// </summary>
		public int Identifier
		{
			get { return _Identifier; }
			set { _Identifier = value; }
		}

		/// <summary>
		/// Gets and sets the buyer's name.
		/// </summary>
		public string Name
		{
			get { return _Name; }
			set { _Name = value; }
		}

		/// <summary>
		/// Gets and sets the buyer's email address.
		/// </summary>
		public string EMailAddress
		{
			get { return _Email; }
			set { _Email = value; }
		}

		/// <summary>
		/// Gets and sets the buyer's phone number.
		/// </summary>
		public string PhoneNumber
		{
			get { return _Phone; }
			set { _Phone = value; }
		}

		/// <summary>
		/// Gets and sets the buyer's questionnaire reponses.
		/// </summary>
		public Questionnaire Questionnaire
		{
			get
			{
				if (_Questionnaire == null)
				{
					_Questionnaire = new Questionnaire();
				}

				return _Questionnaire;
			}
			set { _Questionnaire = value; }
		}

		public object PreferredPlans
		{
			get { return null; }
		}

		public object SelectedPlan
		{
			get { return null; }
		}

		#region IXmlSerializable Members
		
		public System.Xml.Schema.XmlSchema GetSchema()
		{
			return null;
		}

		public void ReadXml(System.Xml.XmlReader reader)
		{
			CustomXmlSerializer cs = new CustomXmlSerializer();
			cs.ReadXml(reader, this);
		}

		public void WriteXml(System.Xml.XmlWriter writer)
		{
			CustomXmlSerializer cs = new CustomXmlSerializer();
			cs.WriteXml(this, writer);
		}
		#endregion
	}
}
