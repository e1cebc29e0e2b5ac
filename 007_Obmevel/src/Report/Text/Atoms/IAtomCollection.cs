/*
 * Contract for a growable, index-addressed store of IAtom values that exposes its backing array
 * and count, with add, insert and remove over single items or array slices.
 */
using System;

namespace Obmevel.Report.Text.Atoms
{
   public interface IAtomCollection
   {
      IAtom[] Buffer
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

      IAtom this[int index]
      {
         get;
         set;
      }

      /// <summary>
      /// Add returns an int, but the contract doesn't state what it denotes, so check the
      /// implementing class before relying on it.
      /// </summary>
      int Add(IAtom value);
      void Add(IAtom[] buffer);
      void Add(IAtom[] buffer, int size);
      void Add(IAtom[] buffer, int offset, int size);

      void Insert(IAtom value, int index);
      void Insert(IAtom[] buffer, int index);
      void Insert(IAtom[] buffer, int size, int index);
      void Insert(IAtom[] buffer, int offset, int size, int index);

      void Remove(int index);
      void Remove(int index, int count);

      void Clear();
   }
}
