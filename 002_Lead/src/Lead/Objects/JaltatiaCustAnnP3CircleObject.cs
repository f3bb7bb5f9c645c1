/*
 * Extends the library's three-point circle annotation without adding state; the serialization
 * constructor lets saved objects be read back as this type.
 */
using System;
using System.Runtime.Serialization;
using Leadtools;
using Leadtools.Annotations;

namespace Lead.Objects
{
	[Serializable()]
    public class JaltatiaCustAnnP3CircleObject : AnnP3CircleObject
	{
		public JaltatiaCustAnnP3CircleObject()
			: base()
		{
		}

		protected JaltatiaCustAnnP3CircleObject(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Returns this subclass, so instances made through Create keep the derived type instead of
		/// the base circle.
		/// </summary>
		protected override AnnObject Create()
		{
			return new JaltatiaCustAnnP3CircleObject();
		}

	}
}
