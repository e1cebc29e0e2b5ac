/*
 * Three settable strings describing a link: its Name, the HRef it points to, and a Target.
 */
namespace Obmevel.Report.Text
{
   public interface IHyperlink 
   {
      string Name
      {
         get;
         set;
      }

      string HRef
      {
         get;
         set;
      }

      string Target
      {
         get;
         set;
      }
   }
   
}
