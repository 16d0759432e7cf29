/*
 * Exposes path substitution to COM clients by forwarding each call, with the same arguments, to
 * one held AdminDataSubstitution.PathSubstitutions instance. Results and any exceptions come from
 * that instance. The wrapper keeps no other state, so any state kept between calls lives in the
 * inner instance.
 */
using System;
using Galtarix.IKdoLib;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.AdminDataSubstitutionCom
{
    [Guid("E964A0C8-4D9A-4a9d-9F0B-37DB2540C9A5")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    public class PathSubstitutions : IPathSubstitutions
    {
        #region Private Fields

        private AdminDataSubstitution.PathSubstitutions pathSubstitutions;

        #endregion

        #region Constructor

        /// <summary>
        /// COM activation needs this public parameterless constructor, and it creates its own inner
        /// instance.
        /// </summary>
        public PathSubstitutions() : this(new AdminDataSubstitution.PathSubstitutions())
        {
        }

        /// <summary>
        /// Lets a subclass supply the inner instance, which is stored as given, with no null check.
        /// </summary>
        protected PathSubstitutions(AdminDataSubstitution.PathSubstitutions pathSubstitutions)
        {
            this.pathSubstitutions = pathSubstitutions;
        }

        #endregion

        #region Public Methods

        public string Substitution(string value, string defaultValue)
        {
            return pathSubstitutions.Substitution(value, defaultValue);
        }

        public string XmlSubstitution(string value)
        {
            return pathSubstitutions.XmlSubstitution(value);
        }

        public void DoSubstitutions(IKdoDatabase database, int batchDefId)
        {
            pathSubstitutions.DoSubstitutions(database, batchDefId);
        }

        public bool ValidatePath
        {
            set
            {
                pathSubstitutions.ValidatePath = value;
            }
        }

        public bool HasSubstitution()
        {
            return pathSubstitutions.HasSubstitution();
        }

        #endregion
    }
}
