/*
 * Abstract base for every parsed item; Type tells consumers which subclass to cast to.
 */
using System;

namespace Obmevel.Readers.HTML {
	abstract class Element {

		public abstract ElementType Type { get; }

	}

}
