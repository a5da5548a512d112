/*
 * Chooses fade, scroll, both or neither; NitroScroll sends the choice as two flags.
 */
namespace MelbeTia.ServerControls
{
	public enum ScrollMode
	{
		Fade,
		Scroll,
		FadeAndScroll,
		None
	}
}
