/*
 * Kinds of HTML items, from tags and content to comments and whitespace.
 */
namespace Obmevel.Readers.HTML
{
	internal enum ElementType
	{
		StartTag,
		EndTag,
		Content,
		Comment,
		Declaration,
		Instruction,
		WhiteSpace
	}
}
