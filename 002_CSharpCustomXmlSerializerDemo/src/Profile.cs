/*
 * Declares the enumerations for question kinds, questionnaire workflow states and serialization
 * depth.
 */
namespace CSharp_CustomXmlSerializer_Demo
{
	public enum QuestionTypes
	{
		Text,
		SelectOne,
		SelectMany
	}

	public enum QuestionnaireState
	{
		Created,
		WaitingResponse,
		Updating,
		Assigned,
		Reviewing,
		Completed,
		Cancelled
	}

	public enum SerializationMethod
	{
		Shallow,
		Deep
	}
}
