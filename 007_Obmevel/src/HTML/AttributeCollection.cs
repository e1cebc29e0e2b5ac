/*
 * A list of attributes with a name lookup that ignores letter case. GetItem builds a lowercase
 * name table on its first call, and UpdateItems rebuilds it. Call UpdateItems after changing the
 * list, or later lookups will not see the change.
 */
using System;
using System.Collections.Generic;

namespace Obmevel.HTML
{
  public class AttributeCollection : List<Attribute>
  {
    private Dictionary<string, Attribute> _hash;

    public Attribute GetItem(string name)
    {
      if (name == null) throw new System.ArgumentNullException("name");

      name = name.ToLower();

      if (_hash == null) UpdateItems();
      if (_hash.ContainsKey(name)) return _hash[name]; else return null;
    }

    public void UpdateItems()
    {
      _hash = new Dictionary<string, Attribute>(25);

      foreach (Attribute attribute in this)
      {
        string name = attribute.Name.ToLower();

        // If two attributes share a name in different cases, the one later in the list wins.
        if (!_hash.ContainsKey(name)) _hash.Add(name, attribute);
        else _hash[name] = attribute;
      }
    }
  }
}
