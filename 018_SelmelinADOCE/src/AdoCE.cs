using System;
using System.Runtime.InteropServices;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	/// <summary>
	/// Provides enumerated values for transaction isolation.
	/// </summary>
	public enum AdoIsolationLevelEnum
	{
		/// <summary>
		/// Cannot overwrite pending changes from more highly isolated transactions. 
		/// </summary>
		adXactUnspecified				=	-1,
		/// <summary>
		/// Cannot update pending changes from more highly isolated transactions.
		/// </summary>
		adXactBrowse					=	256,
		/// <summary>
		/// From another transaction. Committed and uncommitted changes are not visible.
		/// </summary>
		adXactChaos						=	16,
		/// <summary>
		/// From another transaction. In addition to the behavior documented for
		/// <c>adXactReadCommitted</c>, prevents non-repeatable reads, where data
		/// is changed or deleted. New rows may appear in a requery.
		/// </summary>
		adXactCursorStability			=	4096,
		/// <summary>
		/// Same as <c>adXactCursorStability</c>.
		/// </summary>
		adXactReadCommitted				=	4096,
		/// <summary>
		/// From another transaction. Uncommitted changes are not visible. All committed
		/// additions and deletions in other transactions become visible to the current
		/// transaction. 
		/// </summary>
		adXactReadUncommitted			=	256,
		/// <summary>
		/// Prevents changes, including new rows and deleting or changing existing
		/// rows, from another transaction.
		/// </summary>
		adXactRepeatableRead			=	65536,
		/// <summary>
		/// Isolates transactions completely by locking ranges.
		/// </summary>
		adXactIsolated					=	1048576,
		/// <summary>
		/// Same as ADO <c>adXactIsolated</c>.
		/// </summary>
		adXactSerializable				=	1048576
	}

	/// <summary>
	/// Provides enumerated values for recordset locktypes.
	/// </summary>
	public enum AdoLockTypeEnum
	{
		/// <summary>
		/// Indicates unspecified type of provider supplied lock.
		/// </summary>
		adLockUnspecified			=	-1,
		/// <summary>
		/// Indicates read-only records.
		/// </summary>
		adLockReadOnly				=	1,
		/// <summary>
		/// Indicates pessimistic locking, record by record.
		/// </summary>
		adLockPessimistic			=	2,
		/// <summary>
		/// Indicates optimistic locking, record by record.
		/// </summary>
		adLockOptimistic			=	3
	}

	/// <summary>
	/// Provides enumerated values for describing the current state of a Record(set).
	///<remarks>
	///	When the value is repeated in different ADO collections this does not necessarily
	/// imply the same status of the object. Most of the enum values from ADOX, for example,
	/// pertain to Catalog and Table objects. 
	/// </remarks>
	///
	/// </summary>
	public enum AdoObjectStateEnum
	{
		/// <summary>
		/// The object is closed.
		/// </summary>
		adStateClosed				=	0,
		/// <summary>
		/// The object is open.
		/// </summary>
		adStateOpen					=	1
	}

	/// <summary>
	/// Provides enumerated values for field/param/property attributes.
	/// </summary>
	public enum AdoPropertyAttributesEnum
	{
		/// <summary>
		/// The property is not supported by the provider.
		/// </summary>
		adPropNotSupported			=	0,
		/// <summary>
		/// Indicates that the property is required.
		/// </summary>
		adPropRequired				=	1,
		/// <summary>
		/// Indicates that the property is optional.
		/// </summary>
		adPropOptional				=	2,
		/// <summary>
		/// Indicates that the property is read-accessible.
		/// </summary>
		adPropRead					=	512,
		/// <summary>
		/// Indicates that the property is write-accessible.
		/// </summary>
		adPropWrite					=	1024,
	}

	/// <summary>
	/// Specifies the search direction for <c>Recordset.Find</c>.
	/// </summary>
	public enum AdoSearchDirectionEnum
	{
		/// <summary>
		/// Searches backward, from the current record.
		/// </summary>
		adSearchBackward				=	-1,
		/// <summary>
		/// Searches forward, from the current record.
		/// </summary>
		adSearchForward					=	+1
	}

	/// <summary>
	/// Specifies the values used to position to a value in an index.
	/// </summary>
	///<remarks>
	/// These were carefully designed into ADO to make sure you can construct 
	/// a single seek statement using a combination of these and be able 
	/// to express any condition you need.
	/// 
	/// Eg. To make sure that CompanyName=<c>searchstr</c> like 'T%' you would try to seek to 
	/// <c>searchstr</c> using the following:
	/// <code>
	/// rs.Seek( new object[] {searchstr}, AdoSeekEnum.adSeekFirstEQ|AdoSeekEnum.adSeekAfter );
	/// </code>
	/// which would position you on the first record on which the CompanyName is greater than T.
	/// Now to get to the ones starting with T, you simply use:
	/// <code>
	/// while(rs.EOF==false && (string)rs.Fields["CompanyName"].Value.StartsWith( 't' )
	/// {
	///		// do whatever you need
	///		rs.MoveNext();
	/// }
	/// </code>
	/// Another powerful seek is having a where clause like this CompanyName >= 'T' and CompanyName &lt;= 'U'.
	/// As mentioned earlier, CE is missing the adSeekRangeIncluding* (it understands these, but does not expose them),
	/// however, any single point seek can be replaced using the two seekexpression string 
	/// and the binary combination enum. The first step would be to find the first position:
	/// <code>
	/// rs.Seek( new object[] {"T"}, AdoSeekEnum.adSeekFirstEQ ); // finds the first value in the CompanyName column which is at or equal toT
	/// </code>
	/// now we to say that we want all values until we get to 'u', so:
	/// <code>
	/// rs.Seek( new object[] {"u"}, AdoSeekEnum.adSeekFirstEQ ); // finds the first value in the CompanyName column which is at or equal to u
	/// </code>
	/// </remarks>
	public enum AdoSeekEnum
	{
		/// <summary>
		/// Searches for the first key equal to a given value.
		/// </summary>
		///<remarks>ADO does not support this, but CE does</remarks>
		adSeekFirstEQ					=	1,
		/// <summary>
		/// Searches for the last key equal to a given value.
		/// </summary>
		///<remarks>ADO does not support this, but CE does</remarks>
		adSeekLastEQ					=	2,
		/// <summary>
		/// Searches for the key equal to or greater than a given value and positions
		/// the current record there. The key value can greater than (>=) or equal to (=)
		/// the value. If the specified key exists, the current record is positioned to the
		/// first row matching the condition. If the key does not exist, the current record
		/// is the one containing the first key value greater than the specified key.
		/// Use the adSeekAfterEQ constant to position the record pointer at the end of
		/// the range.
		/// </summary>
		adSeekAfterEQ					=	4,
		/// <summary>
		/// Searches for the key greater than a given value and positions the current record
		/// there. The key value can be greater than (>) the value if the specified key exists,
		/// the current record is set just past the last key in the range. If the key does
		/// not exist, the current record is the next key that is greater than the specified key.
		/// Use the adSeekAfter constant to position the record pointer at the beginning
		/// of the range.
		/// </summary>
		adSeekAfter						=	8,
		/// <summary>
		/// Searches for the key equal to or less than a given value and positions the
		/// current record there. The key value can be less than (&lt;=) or equal to (=)
		/// the specified value. If the specified key exists, the current record is set to
		/// the first row matching the condition. If the key does not exist, the current
		/// record is set to the last row matching the condition.
		/// </summary>
		adSeekBeforeEQ				=	16,
		/// <summary>
		/// Searches for the key less than a given value and positions the current record
		/// there. The key value can be less than (&lt;) the specified value. If the specified
		/// key exists, the current record is positioned just past the last row in the
		/// range. If the key does not exist, the current record is the prior key.
		/// </summary>
		adSeekBefore					=	32	
	}

	/// <summary>
	///	Enumerated values for using ADO Filters for Recordsets.
	///	<remarks>
	/// We only specify <c>adFilterNone</c> as this is the only one
	/// that is supported with CE.
	/// </remarks>
	/// </summary>
	public enum AdoFilterGroupEnum
	{
		/// <summary>
		/// Zero is the only filter group value defined here, so a recordset's filter can only be
		/// cleared through this type, never set to a pending, affected or conflicting-records
		/// group. Because the enum has no members other than this one, casting any other integer to
		/// AdoFilterGroupEnum compiles but names no defined value, and Enum.IsDefined reports false
		/// for it. The value is zero, which is also the default for an unassigned field or a new
		/// array element of this enum type, so an uninitialised filter setting already reads as
		/// adFilterNone without an explicit assignment.
		/// </summary>
		adFilterNone = 0,
	}

	/// <summary>
	/// Specifies the type of ADO version to use.
	/// </summary>
	public enum AdoVersionEnum
	{
		/// <summary>
		/// The earliest stable version of ADO.
		/// </summary>
		adVersion30	=	0,
		/// <summary>
		/// A later version of ADO where some of the limitations of
		/// ADO 1.x are addressed.
		/// </summary>
		adVersion31	=	1
	}

	/// <summary>
	/// Specifies values that describe the editing mode of a Recordset.
	/// </summary>
	public enum AdoEditModeEnum
	{
		/// <summary>
		/// No editing is in progress.
		/// </summary>
		adEditNone		=	0,
		/// <summary>
		/// CAn be used to determine if local data have been modified.
		/// </summary>
		adEditInProgress = 1,
		/// <summary>
		/// The Add/AddNew method has been invoked and the current
		/// record is in the copy buffer.
		/// </summary>
		adEditAdd		=	2
	}

	/// <summary>
	/// Specifies values describing transaction properties of ADO Recordsets.
	/// <remarks>We only specify the retaining options as they are the only
	/// ones supported by CE's underlying SQL Engine</remarks>
	/// </summary>
	public enum AdoXactAttributeEnum
	{
		/// <summary>
		/// Performs retaining commits, that is, calling the CommitTrans method
		/// automatically starts a new transaction. Not all providers support this
		/// method; check the Properties collection.
		/// </summary>
		adXactCommitRetaining	=	131072,
		/// <summary>
		/// Performs retaining aborts, that is, calling RollbackTrans automatically
		/// starts a new transaction. Not all providers support this method; check
		/// the Properties collection.
		/// </summary>
		adXactAbortRetaining	=	262144
	}

	/// <summary>
	/// Specifies the error values reported by ADO operations.
	/// </summary>
	public enum AdoErrorValueEnum
	{
		/// <summary>
		/// An argument is invalid.
		/// </summary>
		adErrInvalidArgument			=	0xbb9,
		/// <summary>
		/// There is no current record for this operation.
		/// </summary>
		adErrNoCurrentRecord			=	0xbcd,
		/// <summary>
		/// The operation requested by the application is not allowed.
		/// </summary>
		adErrIllegalOperation			=	0xc93,
		/// <summary>
		/// A transaction is already isolated as best as ODBC driver can.
		/// </summary>
		adErrInTransaction				=	0xcae,
		/// <summary>
		/// The item is unappended.
		/// </summary>
		adErrBoundToCommand				=	0xE7B,
		/// <summary>
		/// The requested operation is not allowed with costant parameters.
		/// </summary>
		adErrFeatureNotAvailable		=	0xcb3,
		/// <summary>
		/// The item is not in the collection.
		/// </summary>
		adErrItemNotFound				=	0xcc1,
		/// <summary>
		/// The object collection already contains the item.
		/// </summary>
		adErrObjectInCollection			=	0xd27,
		/// <summary>
		/// The object has not been initialized.
		/// </summary>
		adErrObjectNotSet				=	0xd5c,
		/// <summary>
		/// The data type conversion is not supported.
		/// </summary>
		adErrDataConversion				=	0xD5D,
		/// <summary>
		/// A object cannot perform the requested operation when closed.
		/// </summary>
		adErrObjectClosed				=	0xe78,
		/// <summary>
		/// The operation is not allowed when the object is open.
		/// </summary>
		adErrObjectOpen					=	0xe79,
		/// <summary>
		/// The provider driver was not found in the registry.
		/// </summary>
		adErrProviderNotFound			=	0xe7a,
		/// <summary>
		/// An invalid command parameter data reference was found.
		/// </summary>
		adErrInvalidParamInfo			=	0xe7c,
		/// <summary>
		/// Invalid connection string argument.
		/// </summary>
		adErrInvalidConnection			=	0xe7d,
	}
}
