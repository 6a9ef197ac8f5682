/*
 * Declares HTML and CSS layout enums for borders, form fields, positioning and floats, each
 * numbered from zero, so FormFieldType.None is 12.
 */
namespace RTE.Convertor
{
	public enum BorderType
	{
		NONE,
		HIDDEN,
		DOTTED,
		DASHED,
		SOLID,
		DOUBLIE,
		GROOVE,
		RIDGE,
		INSERT,
		OUTSET
	}

	public enum FormFieldType
	{
		Form,
		Text,
		TextArea,
		Password,
		Hidden,
		Image,
		Submit,
		Reset,
		Radio,
		CheckBox,
		Select,
		Option
		,None
	}

	public enum PositionType
	{
		Static,
		Absolute,
		Fixed,
		Relative
	}

	public enum FloatType
	{
		None,
		Right,
		Left
	}
}
