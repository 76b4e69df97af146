/*
 * Turns error-mode words into one behaviour and a set of modifiers, and exposes them as flags.
 * Words outside the two fixed sets are dropped without error, both in the constructor and in the
 * property setters, so the object only holds "raise" and some of "retry", "noclear" and
 * "precondition". An empty modifier set is reported as null by Modifiers, which is why each flag
 * checks for null before calling Contains.
 */
namespace Prinotec
{
   using System.Collections.Generic;

   /// <summary>
   /// Windows error messages (WER) behaviours choices
   /// </summary>
   internal class ErrorMode
   {
      #region Constants
      private static readonly HashSet<string> VALID_BEHAVIOURS =
          new HashSet<string>() { "raise" };

      private static readonly HashSet<string> VALID_MODIFIERS =
          new HashSet<string>() { "retry", "noclear", "precondition" };
      #endregion Contants

      #region Private Variables
      /// <summary>
      /// Stays null until a valid word is set or Behaviour is first read.
      /// </summary>
      private string behavior_;
      private readonly HashSet<string> modifiers_;
      #endregion Private Variables

      #region Constructors

      public ErrorMode(params string[] args)
      {
         behavior_ = null;
         modifiers_ = new HashSet<string>();
         SetupBehaviourAndModifiersFromInitArgs_(args);
      }
      #endregion Constructor

      #region Public Properties
      public string Behaviour
      {
         set
         {
            if (VALID_BEHAVIOURS.Contains(value))
            {
               behavior_ = value;
            }
         }
         get
         {
            // Defaults to "raise" and stores it on first read, so ErrorMode() with no arguments
            // still reports ShouldRaise as true.
            return behavior_ ?? (behavior_ = "raise");
         }
      }

      public HashSet<string> Modifiers
      {
         set
         {
            // Clearing first makes an assignment replace the whole set; for example { "retry",
            // "bogus" } leaves only "retry".
            modifiers_.Clear();
            foreach (string mod in value)
            {
               if (VALID_MODIFIERS.Contains(mod))
               {
                  modifiers_.Add(mod);
               }
            }
         }
         get
         {
            if (modifiers_.Count == 0)
            {
               // Gives null instead of an empty set, so callers must test for null before calling
               // Contains.
               return null;
            }
            return modifiers_;
         }
      }

      #endregion Public Properties

      #region Public Methods

      public bool ShouldRetry
      {
         get
         {
            return Modifiers != null && Modifiers.Contains("retry");
         }
      }
      public bool ShouldRaise
      {
         get
         {
            return Behaviour == "raise";
         }
      }
      public bool HavePrecondition
      {
         get
         {
            return Modifiers != null && Modifiers.Contains("precondition");
         }
      }
      public bool ShouldClear
      {
         get
         {
            // With no modifiers this is true, so an ErrorMode with only "precondition" clears the
            // server stack unless "noclear" is also given.
            return Modifiers == null || !Modifiers.Contains("noclear");
         }
      }

      #endregion Public Methods

      #region Private Methods

      /// <summary>
      /// Set error mode's behaviour and modifiers parameters from
      /// given initial error mode parameters.apply approriate missing processing
      /// of error mode value(s)
      /// </summary>
      /// <param name="args"></param>
      private void SetupBehaviourAndModifiersFromInitArgs_(string[] args)
      {
         foreach (var arg in args)
         {
            // The two sets share no word, so a word is either a behaviour or a modifier. A later
            // valid behaviour replaces an earlier one.
            if (VALID_BEHAVIOURS.Contains(arg))
            {
               behavior_ = arg;
            }
            if (VALID_MODIFIERS.Contains(arg))
            {
               modifiers_.Add(arg);
            }
         }
      }

      public override string ToString()
      {
         // Joins modifiers_ directly rather than Modifiers, so an empty set joins to an empty
         // string instead of passing null to Join.
         return $"{Behaviour}, {string.Join(", ", modifiers_)}";
      }
      #endregion Private Methods
   }
}
