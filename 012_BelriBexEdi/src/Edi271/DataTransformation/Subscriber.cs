namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// The subscriber loop (2000C) of a 271: the subscriber's name and address, the AAA that
	/// validates the subscriber and the EB benefits in the order they came (Dependent's members).
	/// </summary>
	public class Subscriber : Dependent
	{
	}
}
