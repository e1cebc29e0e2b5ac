namespace Obmevel.Utils.Unicode
{
    /// <summary>
    /// Unicode joining types, used to choose the contextual letter form.
    /// </summary>
    internal enum JoiningType : byte
    {
        R = 0,  // Right_Joining
        L = 1,  // Left_Joining
        D = 2,  // Dual_Joining
        C = 3,  // Join_Causing
        U = 4,  // Non_Joining
        /// <summary>
        /// Transparent characters are skipped when deciding how neighbours join.
        /// </summary>
        T = 5,  // Transparent
    }
}
