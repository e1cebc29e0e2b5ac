using System;
namespace CfrPart11
{
    /// <summary>
    /// Action type is a enumerated type that indentifies what audit 
    /// trail action is created or requested.
    /// </summary>
    public enum ActionType
    {
        /// <summary>
        /// this item was image captured, created
        /// </summary>
        AddImage,
        /// <summary>
        /// this item has been checked in
        /// </summary>
        CheckIn,
        /// <summary>
        /// this item has been checked out
        /// </summary>
        Checkout,
        /// <summary>
        /// the check out of this item has been undone
        /// </summary>
        UndoCheckout,
        /// <summary>
        /// this item has been approved
        /// </summary>
        Approve,
        /// <summary>
        /// the approval of this item has been undone
        /// </summary>
        UndoApprove,
        /// <summary>
        /// the item was created: the same entry as AddImage, the first version
        /// </summary>
        Creation = AddImage,
    }
}
