/*
 * Wraps an untyped ArrayList; a default instance leaves Items null.
 */
using System.Collections;
public struct xUserDefinedProperties
{
	public ArrayList Items;
}
