namespace ROOT.GALTARIX.CAPTURE.GaltarixCapture
{
	using System;
	using System.Globalization;
	using System.ComponentModel;
	using System.Management;
	using System.Collections;
	using System.Reflection;
	
	// This generated class represents the instance of a CIM class that can be managed
	// through the WMI.
	public partial class Service : System.ComponentModel.Component
	{
		// Private property to hold the embedded WMI object which represents the management path
		//of the object
		private ManagementSystemProperties PrivateSystemProperties;

		// Private property to hold the WMI object which represents the instance of a managed object
        private ManagementObject PrivateLateBoundObject;

		// Private property to hold the auto commit behaviour
		private bool AutoCommitProp;

		// The ManagementBaseObject that is used to obtain information from the server
		private ManagementBaseObject embeddedObj = null;

		// The ManagementBaseObject that reflects the current state of the management object
		private ManagementBaseObject curObj = null;

		// Value indicating if the class is constructed using an embedded ManagementBaseObject
		//as opposed to a ManagementObject
		private bool isEmbedded;
	
		// Private static fields for namespace and class name
        private static string CreatedWmiNamespace = @"root\galtarix\capture";
        private static string CreatedClassName = "GaltarixCapture_Service";

		// Private static property to hold the management scope info of the class
		private static ManagementScope statMgmtScope = null;

		/// <summary>
		/// Macro to check if the class is created for an instance that really belongs to it.
		///</summary>
		///<param name="theObj">The ManagementBaseObject to check.</param>
		///<returns>The value indicating whether the object is an instance of the class or one of
		///			its derived classes. </returns>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		private bool CheckIfProperClass(ManagementBaseObject theObj)
		{
			// The class name matches case-insensitively under the invariant culture, so
			// "galtarixcapture_service" is accepted. If it differs, the ancestor list below is
			// searched, so instances of derived classes are accepted too.
			if((theObj != null) && (string.Compare(((string)(theObj["__CLASS"])), this.ManagementClassName, true, CultureInfo.InvariantCulture) == 0))
				return true;
			else
			{
				// This runs for a null theObj too, because the first test is joined with the null
				// check. The indexer is then called on null and throws instead of returning false.
				System.Array parentClasses = ((System.Array)(theObj["__DERIVATION"]));
				if((parentClasses != null))
				{
					for (int ii = 0; (ii < parentClasses.Length); ii = (ii + 1))
					{
						if((string.Compare(((string)(parentClasses.GetValue(ii))), this.ManagementClassName, true, CultureInfo.InvariantCulture) == 0))
							return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Macro to check if the class is created for an instance that really belongs to it.
		///</summary>
		///<param name="mgmtScope">The management scope.</param>
		///<param name="path">The management path the instance.</param>
		///<param name="OptionsParam">The ObjectGetOptions param to select specified properties.</param>
		///<returns>The value indicating whether the object is an instance of the class or one of
		///			its derived classes. </returns>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		private bool CheckIfProperClass(ManagementScope mgmtScope, ManagementPath path, ObjectGetOptions OptionsParam)
		{
			// A path whose ClassName matches is accepted without any server call. Any other path
			// makes a ManagementObject and checks its __CLASS and __DERIVATION, which binds to WMI
			// and can throw if the instance does not exist.
			if(((path != null) 
						&& (string.Compare(path.ClassName, this.ManagementClassName, true, CultureInfo.InvariantCulture) == 0)))
				return true;
			else
				return this.CheckIfProperClass(new ManagementObject(mgmtScope, path, OptionsParam));
		}

		/// <summary>
		/// Constructor taking an embedded management object
		///</summary>
		public Service(System.Management.ManagementBaseObject theObject)
		{
			// Any exception, from the class check or elsewhere, leaves constructed false. The
			// finally block then disposes the component before the exception propagates.
			bool constructed = false;
			try
			{
				this.Initialize();
				// The check runs after Initialize, so a failure still finds isEmbedded false and
				// AutoCommitProp true when Dispose runs in the finally block.
				if ((CheckIfProperClass(theObject) == true))
				{
					this.embeddedObj = theObject;
					this.PrivateSystemProperties = new ManagementSystemProperties(theObject);
					this.curObj = this.embeddedObj;
					// An embedded object has no PrivateLateBoundObject. Scope and Path therefore
					// return null, and every Put or commit is skipped. Changes stay in the
					// in-memory object only.
					this.isEmbedded = true;
				}
				else
				{
					throw new System.ArgumentException("Class name does not match.");
				}
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Constructor taking the managed object.
		///</summary>
		public Service(System.Management.ManagementObject theObject)
		{
			bool constructed = false;
			try
			{
				this.Initialize();
				if ((CheckIfProperClass(((ManagementBaseObject)(theObject))) == true))
				{
					this.PrivateLateBoundObject = theObject;
					this.PrivateSystemProperties = new ManagementSystemProperties(PrivateLateBoundObject);
					// curObj and PrivateLateBoundObject are the same object. Setters write through
					// curObj, and Put sends those values from PrivateLateBoundObject.
					this.curObj = this.PrivateLateBoundObject;
				}
				else
				{
					throw new System.ArgumentException("Class name does not match.");
				}
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Constructor taking the management path of the managed object.
		///</summary>
		public Service(ManagementScope mgmtScope, ManagementPath path, ObjectGetOptions getOptions)
		{
			bool constructed = false;
			try
			{
				this.InitializeObject(mgmtScope, path, getOptions);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Constructor taking the management path of the managed object.
		///</summary>
		public Service(ManagementPath path)
		{
			bool constructed = false;
			try
			{
				// A null scope goes to the ManagementObject constructor unchanged. StaticScope is
				// not used by the path-based constructors.
				this.InitializeObject(null, path, null);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Constructor taking the management path of the managed object and using the
		///specified management scope.
		///</summary>
		public Service(ManagementScope mgmtScope, ManagementPath path)
		{
			bool constructed = false;
			try
			{
				this.InitializeObject(mgmtScope, path, null);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Constructor - taking the management path of the managed object.
		///</summary>
		public Service(ManagementPath path, System.Management.ObjectGetOptions getOptions)
		{
			bool constructed = false;
			try
			{
				this.InitializeObject(null, path, getOptions);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Constructor - taking the key of the managed object and using the
		///specified management scope.
		///</summary>
		public Service(ManagementScope mgmtScope, uint keyId)
		{
			bool constructed = false;
			try
			{
				// The path comes from ConstructPath(keyId), so the key value decides which
				// instance is bound.
				this.InitializeObject(mgmtScope, new ManagementPath(Service.ConstructPath(keyId)), null);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Constructor - taking the key of the managed object.
		///</summary>
		public Service(uint keyId)
		{
			bool constructed = false;
			try
			{
				this.InitializeObject(null, new ManagementPath(Service.ConstructPath(keyId)), null);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Default Constructor
		///</summary>
		public Service()
		{
			bool constructed = false;
			try
			{
				// With a null path the class check is skipped, so an unbound ManagementObject is
				// wrapped.
				this.InitializeObject(null, null, null);
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					this.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// The WMI namespace that holds the class.
		///</summary>
		[System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public string OriginatingNamespace
		{
			get
			{
				return "root\\galtarix\\capture";
			}
		}
		
		/// <summary>
		/// This property will return "GaltarixCapture_Service" the WMI class under WMI management.
		///</summary>
		[System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		public string ManagementClassName
		{
			get
			{
				// Falls back to the generated class name when no object is bound, when it has no
				// ClassPath, or when __CLASS is null or empty.
				string strRet = CreatedClassName;
				if ((null != this.curObj))
				{
					if ((null != this.curObj.ClassPath))
					{
						strRet = ((string)(this.curObj["__CLASS"]));
						if (((null == strRet) 
									|| (strRet == string.Empty)))
						{
							strRet = CreatedClassName;
						}
					}
				}
				return strRet;
			}
		}

		/// <summary>
		/// Property returning the system properties of the object
		///</summary>
		[System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public ManagementSystemProperties SystemProperties
		{
			get
			{
				return PrivateSystemProperties;
			}
		}

		/// <summary>
		/// Property returning the underlying lateboud object
		///</summary>
        [System.ComponentModel.Browsable(false)]
		[System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		public System.Management.ManagementBaseObject LateBoundObject
		{
			get
			{
				return this.curObj;
			}
		}

		/// <summary>
		/// Property to show, set the scope for this instance of the class
		///</summary>
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(true)]
        public System.Management.ManagementScope Scope
		{
			get
			{
				if ((this.isEmbedded == false))
				{
					// Only for non-embedded instances. PrivateLateBoundObject is always set on
					// that path.
					return this.PrivateLateBoundObject.Scope;
				}
				else
				{
					return null;
				}
			}
			set
			{
				// For an embedded object the assignment is silently ignored.
				if ((this.isEmbedded == false))
				{
					this.PrivateLateBoundObject.Scope = value;
				}
			}
		}
		
		/// <summary>
		/// Property that allows the user to commit the object.
		///</summary>
		[System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public bool AutoCommit
		{
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
			{
				return this.AutoCommitProp;
			}
			[param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
			set
			{
				this.AutoCommitProp = value;
			}
		}
		
		/// <summary>
		/// Property returning the ManagementPath of the underlying WMI object.
		///</summary>
		[System.ComponentModel.Browsable(true)]
        public System.Management.ManagementPath Path
		{
			get
			{
				if ((this.isEmbedded == false))
				{
					return this.PrivateLateBoundObject.Path;
				}
				else
				{
					return null;
				}
			}
			set
			{
				if ((this.isEmbedded == false))
				{
					// A null scope and options are passed, so a path with a different class name
					// is resolved on the default scope to check its derivation.
					if ((CheckIfProperClass(null, value, null) != true))
					{
						throw new System.ArgumentException("Class name does not match.");
					}
					this.PrivateLateBoundObject.Path = value;
				}
			}
		}

		/// <summary>
		/// Static property to hold the WMI namespace scope on a class level
		///</summary>
		[System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		public static System.Management.ManagementScope StaticScope
		{
			get
			{
				return statMgmtScope;
			}
			set
			{
				// Shared by all instances and threads. It is used by GetInstances and
				// CreateInstance when they are given no scope.
				statMgmtScope = value;
			}
		}
		
		/// <summary>
		/// Property to indicate if the value is still NULL.
		///</summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public bool IsIdNull
		{
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
			{
				// This reads the property from curObj. It throws if curObj is null, which happens
				// when no object was bound.
				if ((this.curObj["Id"] == null))
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}
		
		///<summary>
		///The service identifier.
		///</summary>
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.TypeConverter(typeof(WMIValueTypeConverter))]
        public uint Id
		{
			set
			{
				// The value is boxed as uint, matching the property's CIM type. With AutoCommit on
				// (the default after Initialize), every assignment makes a separate Put round
				// trip.
				this.curObj["Id"] = value;
				if ((AutoCommitProp == true))
				{
					if ((this.isEmbedded == false))
					{
						PrivateLateBoundObject.Put();
					}
				}
			}
		}
		
		/// <summary>
		/// The service name.
		///</summary>
		[System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
		public string Name
		{
			get
			{
				return ((string)(this.curObj["Name"]));
			}
			set
			{
				// Assigning null clears the WMI value, as ResetName does.
				this.curObj["Name"] = value;
				if ((AutoCommitProp == true))
				{
					if ((this.isEmbedded == false))
					{
						this.PrivateLateBoundObject.Put();
					}
				}
			}
		}
		
		/// <summary>
		/// Property to indicate if the value is still NULL.
		///</summary>
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public bool IsQueueIdNull
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
			{
				if ((this.curObj["QueueId"] == null))
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}
		
		/// <summary>
		/// The identifier of the registered queue.
		///</summary>
		[System.ComponentModel.TypeConverter(typeof(WMIValueTypeConverter))]
		[System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public uint QueueId
		{
			set
			{
				this.curObj["QueueId"] = value;
				if ((AutoCommitProp == true))
				{
					if ((this.isEmbedded == false))
					{
						this.PrivateLateBoundObject.Put();
					}
				}
			}
		}
		
        /// <summary>
		/// Check if the specified property holds a value
		///</summary>
		///<returns>Value indicating if the specified property is not NULL.</returns>
		private System.Boolean ShouldSerializeId()
		{
			// PropertyGrid-style designers find this by the ShouldSerialize naming pattern.
			// WMIValueTypeConverter.ConvertTo relies on it to render NULL as an empty string.
			if ((this.IsIdNull == false))
			{
				return true;
			}
			else
			{
				return false;
			}
		}

		///<summary>
		/// Macros for setting properties to null
		///</summary>
		private void ResetName()
		{
			this.curObj["Name"] = null;
			if ((AutoCommitProp == true))
			{
				if ((this.isEmbedded == false))
				{
					this.PrivateLateBoundObject.Put();
				}
			}
		}
		
		/// <summary>
		/// Check if the specified property holds a value
		///</summary>
		///<returns>Value indicating if the specified property is not NULL.</returns>
		private System.Boolean ShouldSerializeQueueId()
		{
			if ((this.IsQueueIdNull == false))
			{
				return true;
			}
			else
			{
				return false;
			}
		}
		
		/// <summary>
		/// Macros for setting properties to null
		///</summary>
		private void ResetQueueId()
		{
			this.curObj["QueueId"] = null;
			if ((AutoCommitProp == true))
			{
				if ((this.isEmbedded == false))
				{
					this.PrivateLateBoundObject.Put();
				}
			}
		}
		
		/// <summary>
		/// Method to commit the changes made to the instance to the physical repository and reflect those
		///changes in the object
		///</summary>
		[System.ComponentModel.Browsable(true)]
		public void CommitObject(PutOptions putOptions)
		{
			if ((this.isEmbedded == false))
			{
				// The put options control the kind of write, such as create-only or update-only.
				// Embedded objects are never written.
				this.PrivateLateBoundObject.Put(putOptions);
			}
		}
		
		[System.ComponentModel.Browsable(true)]
		public void CommitObject()
		{
			if ((this.isEmbedded == false))
			{
				this.PrivateLateBoundObject.Put();
			}
		}
		
		// Function to initialize internal variables
		private void Initialize()
		{
			// AutoCommit defaults to true, so each property setter writes immediately unless a
			// caller turns it off first.
			this.AutoCommitProp = true;
			this.isEmbedded = false;
		}
		
		// Help for internal variable setting
		private void InitializeObject(ManagementScope mgmtScope, ManagementPath path, ObjectGetOptions getOptions)
		{
			// Initialize private variables
			this.Initialize();
			// A null path is allowed and yields an unbound object. Otherwise a class mismatch
			// throws before any field is assigned.
			if (((path != null) &&
						(this.CheckIfProperClass(mgmtScope, path, getOptions) != true)))
			{
				throw new System.ArgumentException("Class name does not match.");
			}
            PrivateLateBoundObject = new ManagementObject(mgmtScope, path, getOptions);
			PrivateSystemProperties = new ManagementSystemProperties(PrivateLateBoundObject);
			curObj = this.PrivateLateBoundObject;
		}
		
		/// <summary>
		/// Function to retrieve all the instances of the class in a collection
		///</summary>
		///<returns>Collection containing ServiceCollection.</returns>
		public static ServiceCollection GetInstances(ManagementScope mgmtScope, string condition, string[] selectedProperties)
		{
			// Scope order: the explicit argument first, then StaticScope, then a new local scope
			// on the class namespace.
			if ((null == mgmtScope))
			{
				if ((null == statMgmtScope))
				{
					mgmtScope = new ManagementScope();
					mgmtScope.Path.NamespacePath = "root\\galtarix\\capture";
				}
				else
				{
					mgmtScope = statMgmtScope;
				}
			}
			// A null condition or null selectedProperties gives an unfiltered query over all
			// properties.
			ManagementObjectSearcher ObjectSearcher = new ManagementObjectSearcher(mgmtScope, new SelectQuery("GaltarixCapture_Service", condition, selectedProperties));
			EnumerationOptions enumOptions = new EnumerationOptions();
			// EnsureLocatable makes each returned object carry its path, so the wrappers can later
			// Put or Delete.
			enumOptions.EnsureLocatable = true;
			ObjectSearcher.Options = enumOptions;
			return new ServiceCollection(ObjectSearcher.Get());
		}
		
		public static ServiceCollection GetInstances(ManagementScope mgmtScope, string[] selectedProperties)
		{
			return Service.GetInstances(mgmtScope, null, selectedProperties);
		}
		
		public static ServiceCollection GetInstances(ManagementScope mgmtScope, string condition)
		{
			return Service.GetInstances(mgmtScope, condition, null);
		}
		
		public static ServiceCollection GetInstances(ManagementScope mgmtScope, EnumerationOptions enumOptions)
		{
			if ((null == mgmtScope))
			{
				if ((null == statMgmtScope))
				{
					mgmtScope = new ManagementScope();
					mgmtScope.Path.NamespacePath = "root\\galtarix\\capture";
				}
				else
				{
					mgmtScope = statMgmtScope;
				}
			}
			ManagementPath pathObj = new ManagementPath();
			pathObj.ClassName = "GaltarixCapture_Service";
			pathObj.NamespacePath = "root\\galtarix\\capture";
            ManagementClass ClassObj = new ManagementClass(mgmtScope, pathObj, null);
			// A caller-supplied enumOptions is used as given, so without EnsureLocatable the
			// results may lack paths.
			if ((null == enumOptions))
			{
				enumOptions = new EnumerationOptions();
				enumOptions.EnsureLocatable = true;
			}
			return new ServiceCollection(ClassObj.GetInstances(enumOptions));
		}
		
		public static ServiceCollection GetInstances(string condition, string[] selectedProperties)
		{
			return Service.GetInstances(null, condition, selectedProperties);
		}
		
		public static ServiceCollection GetInstances(string[] selectedProperties)
		{
			return Service.GetInstances(null, null, selectedProperties);
		}
		
		public static ServiceCollection GetInstances(string condition)
		{
			return Service.GetInstances(null, condition, null);
		}
		
		public static ServiceCollection GetInstances()
		{
			return Service.GetInstances(null, null, null);
		}
		
		///<summary>
		/// Function to create an appropriate management Object for this class or null
		///</summary>
		[System.ComponentModel.Browsable(true)]
        public static Service CreateInstance()
		{
			// This local differs from the static field statMgmtScope by one letter. It falls back
			// to a new scope on CreatedWmiNamespace.
			ManagementScope statMgmtSope;
			if ((statMgmtScope == null))
			{
				statMgmtSope = new ManagementScope();
				statMgmtSope.Path.NamespacePath = CreatedWmiNamespace;
			}
			else
			{
				statMgmtSope = statMgmtScope;
			}
			ManagementPath pathObj = new ManagementPath(CreatedClassName);
 
            ManagementClass classObj = new ManagementClass(statMgmtSope, pathObj, null);
			// The new instance exists only in memory until CommitObject or an auto-committed
			// setter calls Put.
			return new Service(classObj.CreateInstance());
		}
		
		///<summary>
		/// Method to Delete the current Instance of this Class
		///</summary>
		[System.ComponentModel.Browsable(true)]
        public void Delete()
		{
			// Throws NullReferenceException for embedded instances, because they have no
			// PrivateLateBoundObject.
			PrivateLateBoundObject.Delete();
		}
		///<summary>
		/// Strongly typed collection containing a collective list of Service objects
		///</summary>
        public class ServiceCollection : System.Collections.ICollection
		{
			private ManagementObjectCollection privColObj;
			// Constructor for ServiceCollection
			public ServiceCollection(ManagementObjectCollection objCollection)
			{
				privColObj = objCollection;
			}
			
			/// Property returns the number of objects in the collection.
			public virtual int Count
			{
				get
				{
					return privColObj.Count;
				}
			}
			
			public virtual bool IsSynchronized
			{
                [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
                get
				{
					return privColObj.IsSynchronized;
				}
			}
			
			public virtual object SyncRoot
			{
				get
				{
					// Returns the wrapper itself, not the inner collection's SyncRoot.
					return this;
				}
			}
			
			public virtual void CopyTo(System.Array array, int index)
			{
				privColObj.CopyTo(array, index);
				int nCtr;
				// The loop runs over the whole destination array, not from index, so wrapping
				// starts at slot 0 whatever index is. Any slot before index, or past the copied
				// items, must already hold a ManagementObject or the cast fails.
				for (nCtr = 0; (nCtr < array.Length); nCtr = (nCtr + 1))
				{
					array.SetValue(new Service(((ManagementObject)(array.GetValue(nCtr)))), nCtr);
				}
			}
			
			// Method that enables support for foreach semantics.
			public virtual IEnumerator GetEnumerator()
			{
				return new ServiceEnumerator(this.privColObj.GetEnumerator());
			}

			public class ServiceEnumerator : System.Collections.IEnumerator
			{
                private ManagementObjectCollection.ManagementObjectEnumerator privObjEnum;
				
				// Constructor
                public ServiceEnumerator(ManagementObjectCollection.ManagementObjectEnumerator objEnum)
				{
					privObjEnum = objEnum;
				}
				
				/// Property returns the current Service in the collection.
				public virtual object Current
				{
					get
					{
						// Each read of Current builds a new Service wrapper, so two reads of the
						// same position give two distinct objects over the same ManagementObject.
						return new Service(((ManagementObject)(privObjEnum.Current)));
					}
				}
				
				/// <summary>
				///Method that indicates if the iterator has reached the end of the collection.
				///</summary>
				public virtual bool MoveNext()
				{
					return privObjEnum.MoveNext();
				}
				
				/// <summary>
				///Method to reset the iterator.
				///</summary>
				public virtual void Reset()
				{
					privObjEnum.Reset();
				}
			}
		}
		
		/// <summary>
		/// TypeConverter to handle null values for ValueType properties
		///</summary>
		public class WMIValueTypeConverter : System.ComponentModel.TypeConverter
		{
			private System.ComponentModel.TypeConverter baseConverter;
			private System.Type baseType;
			
			public WMIValueTypeConverter(System.Type inBaseType)
			{
				this.baseConverter = System.ComponentModel.TypeDescriptor.GetConverter(inBaseType);
				this.baseType = inBaseType;
			}
			
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Type srcType)
			{
				return baseConverter.CanConvertFrom(context, srcType);
			}
			
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool CanConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Type destinationType)
			{
				return baseConverter.CanConvertTo(context, destinationType);
			}
			
			public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
			{
				return baseConverter.ConvertFrom(context, culture, value);
			}
			
			public override object CreateInstance(System.ComponentModel.ITypeDescriptorContext context, System.Collections.IDictionary dictionary)
			{
				return baseConverter.CreateInstance(context, dictionary);
			}
			
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetCreateInstanceSupported(System.ComponentModel.ITypeDescriptorContext context)
			{
				return baseConverter.GetCreateInstanceSupported(context);
			}
			
			public override System.ComponentModel.PropertyDescriptorCollection GetProperties(System.ComponentModel.ITypeDescriptorContext context, object value, System.Attribute[] attributeVar)
			{
				return baseConverter.GetProperties(context, value, attributeVar);
			}
			
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetPropertiesSupported(System.ComponentModel.ITypeDescriptorContext context)
			{
				return baseConverter.GetPropertiesSupported(context);
			}
			
			public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
			{
				return baseConverter.GetStandardValues(context);
			}
			
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetStandardValuesExclusive(System.ComponentModel.ITypeDescriptorContext context)
			{
				return baseConverter.GetStandardValuesExclusive(context);
			}
			
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            public override bool GetStandardValuesSupported(System.ComponentModel.ITypeDescriptorContext context)
			{
				return baseConverter.GetStandardValuesSupported(context);
			}
			
			public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, System.Type destinationType)
			{
				// Enum-typed properties show "NULL_ENUM_VALUE" when the value is null and not
				// serialized. value.GetType() is called before the null test, so a null value
				// throws first.
				if ((this.baseType.BaseType == typeof(System.Enum)))
				{
					if ((value.GetType() == destinationType))
					{
						return value;
					}
					if (((null == value) 
								&& ((null != context) 
								&& (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) == false))))
					{
						return "NULL_ENUM_VALUE";
					}
					return baseConverter.ConvertTo(context, culture, value, destinationType);
				}
				// This covers bool properties: a null value with serialization off shows an empty
				// string.
				if (((this.baseType == typeof(bool)) 
							&& (this.baseType.BaseType == typeof(System.ValueType))))
				{
					if (((null == value) 
								&& ((null != context) 
								&& (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) == false))))
					{
						return "";
					}
					return baseConverter.ConvertTo(context, culture, value, destinationType);
				}
				// For all other value types, an unset property (ShouldSerialize false) shows an
				// empty string whatever value is passed.
				if (((null != context) 
							&& (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) == false)))
				{
					return "";
				}
				return baseConverter.ConvertTo(context, culture, value, destinationType);
			}
		}
		
		/// <summary>
		///Represents System class
		///</summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public class ManagementSystemProperties
		{
			private System.Management.ManagementBaseObject PrivateLateBoundObject;

			public ManagementSystemProperties(System.Management.ManagementBaseObject ManagedObject)
			{
				PrivateLateBoundObject = ManagedObject;
			}
			
			/// <summary>
			///Name of the class.
			///</summary>
			[System.ComponentModel.Browsable(true)]
			public string CLASS
			{
				get
				{
					// All system properties read __-prefixed WMI system properties and return null
					// if the underlying object lacks them.
					return ((string)(PrivateLateBoundObject["__CLASS"]));
				}
			}
			
			///Name of the immediate superclass.
			[System.ComponentModel.Browsable(true)]
			public string SUPERCLASS
			{
				get
				{
					return ((string)(PrivateLateBoundObject["__SUPERCLASS"]));
				}
			}
			
			///The name of the root class in the hierarchy of this object. This can be used as a handle for all the instances of subclasses of that root class.
			[System.ComponentModel.Browsable(true)]
			public string DYNASTY
			{
				get
				{
					return ((string)(PrivateLateBoundObject["__DYNASTY"]));
				}
			}
			
			///Relative path to the instance from its namespace.
			[System.ComponentModel.Browsable(true)]
			public string RELPATH
			{
				get
				{
					return ((string)(PrivateLateBoundObject["__RELPATH"]));
				}
			}
			
			///An array containing the class names of all a class’ ancestors.
			[System.ComponentModel.Browsable(true)]
			public string[] DERIVATION
			{
				get
				{
					return ((string[])(PrivateLateBoundObject["__DERIVATION"]));
				}
			}
			
			///The name of the server where the WMI repository that manages this namespace is located.
			[System.ComponentModel.Browsable(true)]
			public string SERVER
			{
				get
				{
					return ((string)(PrivateLateBoundObject["__SERVER"]));
				}
			}
			
			/// The name of the namespace where the object or class is stored.
			[System.ComponentModel.Browsable(true)]
			public string NAMESPACE
			{
				get
				{
					return ((string)(PrivateLateBoundObject["__NAMESPACE"]));
				}
			}
			
			/// The fully-qualified path to an object. 
			[System.ComponentModel.Browsable(true)]
			public string PATH
			{
				get
				{
					return ((string)(PrivateLateBoundObject["__PATH"]));
				}
			}
		}
	}
}
