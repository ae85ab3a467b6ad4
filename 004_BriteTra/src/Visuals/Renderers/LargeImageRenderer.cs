/*
 * Declares a public renderer class with no members, not derived from ViewportRenderer.
 */
namespace BriteTra.Visuals.Renderers {
	public class LargeImageRenderer {

	}
}
