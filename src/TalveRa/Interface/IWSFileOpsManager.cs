using System.Linq;

namespace TalveRa.Interface
{
    /// <summary>
    /// An <see cref="TalveRa.Interface.IWSFileOpsManager"/> interface provides access to ODWS' FileManager WS feature set that deals with file system operations such as: copy,move,delete files and folders.
    /// </summary>
    public interface IWSFileOpsManager
    {
        /// <summary> 
        /// Method Copy.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        /// <param name="strDstPath">
        /// A destination path 
        /// </param>
        /// <param name="strSrcPath">
        /// A source path
        /// </param>
        /// </summary>
        int Copy(ref TalveRa.DataStructures.CContext cContext, string strDstPath, string strSrcPath);

        ///<summary>
        /// Method Rename.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strSrcPath">
        /// The full path and name of the file being renamed
        /// </param>
        ///<param name="strDstPath">
        /// The new name of the file
        /// </param>
        ///</summary>
        int Rename(ref TalveRa.DataStructures.CContext cContext, string strDstPath, string strSrcPath);

        ///<summary>
        /// Method Move.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strDstPath">
        /// A destination path 
        /// </param>
        ///<param name="strSrcPath">
        /// A source path
        /// </param>
        ///</summary> 
        int Move(ref TalveRa.DataStructures.CContext cContext, string strDstPath, string strSrcPath);

        ///<summary>
        /// Method Delete.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strFilePath">The path to the file being deleted</param>
        ///</summary>
        int Delete(ref TalveRa.DataStructures.CContext cContext, string strFilePath);

        ///<summary>
        /// Method ResolveMetadataConflictOnUpload.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="lDocID">Is the ID of the Oracle Drive document with conflicting metadata</param>
        ///<param name="strRemoteFilePath">The remote path from where file is to be uploaded</param>
        ///</summary>
        int ResolveMetadataConflictOnUpload(ref TalveRa.DataStructures.CContext cContext, long lDocID, string strRemoteFilePath);

        ///<summary>
        /// Method ResolveMetadataConflictOnMove.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strDestPath">The destination location of the file on Oracle Drive</param>
        ///<param name="strSrcPath">The source location of the file on Oracle Drive</param>
        ///</summary>
        int ResolveMetadataConflictOnMove(ref TalveRa.DataStructures.CContext cContext, string strDestPath, string strSrcPath);

        /// <summary>
        /// Method ResolveWorkflowConflictOnMove.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strDestPath">The destination location of the file on Oracle Drive</param>
        ///<param name="strSrcPath">The source location of the file on Oracle Drive</param>
        ///</summary>
        int ResolveWorkflowConflictOnMove(ref TalveRa.DataStructures.CContext cContext, string strDestPath, string strSrcPath);

        ///<summary>
        /// Method ResolveWorkflowConflictOnUpload.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="lDocID">Is the ID of the Oracle Drive document with conflicting metadata</param>
        ///<param name="strRemoteFilePath">The remote path from where file is to be uploaded</param>
        ///</summary>
        int ResolveWorkflowConflictOnUpload(ref TalveRa.DataStructures.CContext cContext, long lDocID, string strRemoteFilePath);

        ///<summary>
        /// Method ResolveWorkflowConflictOnDelete.
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        ///<param name="strFilePath">The path of the document to delete</param>
        ///</summary>
        int ResolveWorkflowConflictOnDelete(ref TalveRa.DataStructures.CContext cContext, string strFilePath);

        /// <summary>
        /// Method CalculateSizeOnURL - calculates the size on disk of the specified folder/file 
        /// <param name="cContext">
        /// Current <see cref="TalveRa.DataStructures.CContext"/> execution context
        /// </param>
        /// <param name="path"> path  to calculate size for</param>
        /// <param name="size">size value to be returned on successful execution</param>
        /// <param name="doccount">doc count value to be returned on successful execution</param>
        ///</summary>
        int CalculateSizeOnURL(ref TalveRa.DataStructures.CContext cContext, string path, ref float size, ref int doccount);


    }//class ends
}
