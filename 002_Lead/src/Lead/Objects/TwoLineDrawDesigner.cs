using System;
using System.Windows.Forms;
using Leadtools.Annotations;

namespace Lead.Objects
{
	/// <summary>
	/// Draws a TwoLineObject (two segments, four clicks). Declaration only until L13.
	/// </summary>
	public class TwoLineDrawDesigner : AnnDrawDesigner
	{
		public override bool MouseDown(MouseEventArgs e)
		{
			throw new NotImplementedException("L13: TwoLineDrawDesigner.MouseDown");
		}
	}
}
