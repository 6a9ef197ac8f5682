/*
 * Empty base for per-engine state kept in z_stream_s.state.
 */
namespace Xceed.Compression.CompressionEngine.Managed
{
	abstract internal class internal_state
	{
	}
}
