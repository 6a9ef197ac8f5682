// The namespace that the Word and Excel document classes import; it holds no type yet.
namespace RTE.Converters.Rtf
{
}
