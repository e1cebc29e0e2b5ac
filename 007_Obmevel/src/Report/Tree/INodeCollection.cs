/*
 * Contract for a growable, index-addressed store of INode values that exposes its backing array
 * and count, with add, insert and remove over single items or array slices.
 */
using System;

namespace Obmevel.Report.Tree
{
   public interface INodeCollection
   {
      INode[] Buffer
      {
         get;
      }

      int Size
      {
         get;
      }

      int GrowCapacity
      {
         get;
         set;
      }

      INode this[int index]
      {
         get;
         set;
      }

      int Add(INode value);
      void Add(INode[] buffer);
      void Add(INode[] buffer, int size);
      void Add(INode[] buffer, int offset, int size);

      void Insert(INode value, int index);
      void Insert(INode[] buffer, int index);
      void Insert(INode[] buffer, int size, int index);
      void Insert(INode[] buffer, int offset, int size, int index);

      /// <summary>
      /// Removal works only by index, since there is no remove-by-value, so callers must find a
      /// node's position first.
      /// </summary>
      void Remove(int index);
      void Remove(int index, int count);

      void Clear();
   }
}
