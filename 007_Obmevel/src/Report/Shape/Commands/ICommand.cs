/*
 * Declares the base path command, which exposes only its read-only CommandType.
 */
namespace Obmevel.Report.Shape.Commands
{
 #region Using directives

 #endregion

 public interface ICommand
 {
  CommandType Type { get; }
 }
}
