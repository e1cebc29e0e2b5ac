using System;
using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
	/// <summary>
	/// Represents document information
	/// </summary>
	public interface IInfo
	{
		/// <summary>
		/// Gets format version
		/// </summary>
		float Version { get; }

		/// <summary>
		/// Gets document title
		/// </summary>
		string Title { get; }

		/// <summary>
		/// Gets document subject
		/// </summary>
		string Subject { get; }

		/// <summary>
		/// Gets document author
		/// </summary>
		string Author { get; }

		/// <summary>
		/// Gets document manager
		/// </summary>
		string Manager { get; }

		/// <summary>
		/// Gets document company
		/// </summary>
		string Company { get; }

		/// <summary>
		/// Gets document copyright
		/// </summary>
		string Copyright { get; }

		/// <summary>
		/// Gets document category
		/// </summary>
		string Category { get; }

		/// <summary>
		/// Gets document keywords
		/// </summary>
		string Keywords { get; }

		/// <summary>
		/// Gets document comments
		/// </summary>
		string Comments { get; }

		/// <summary>
		/// Gets document creator
		/// </summary>
		string Creator { get; }

		/// <summary>
		/// Gets document creation time
		/// </summary>
		DateTime Created { get; }

		/// <summary>
		/// Gets document modified time
		/// </summary>
		DateTime Modified { get; }

		/// <summary>
		/// Gets document properties
		/// </summary>
		Dictionary<string, string> Properties { get; }
	}
}
