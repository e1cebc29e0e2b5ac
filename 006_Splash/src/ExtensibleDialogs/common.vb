Imports System.Runtime.InteropServices

Namespace ExtensibleDialogs
   ''' <summary>
   ''' Sequential layout keeps the declared field order, so marshalling matches the native
   ''' structure.
   ''' </summary>
   <StructLayout(LayoutKind.Sequential)> Friend Structure POINT
      Public X, Y As Int32
   End Structure
   ''' <summary>
   ''' Keep the fields in this order.
   ''' </summary>
   <StructLayout(LayoutKind.Sequential)> Friend Structure RECT
      '  The position of the left side of the rectangle 
      Public left As Int32
      '  The position of the top side of the rectangle 
      Public top As Int32
      '  The position of the right side of the rectangle 
      Public right As Int32
      '  The position of the bottom side of the rectangle 
      Public bottom As Int32
   End Structure
End Namespace
