/*
 * Maps a row's id and file_path columns onto one record per stored file path.
 */
using System;


namespace DataAccess2
{
    class AttachmentFile
    {
        [GARTARO.DBHelpers.MapToFieldAttribute("id")]
public System.Guid Id { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("file_path")]
public string FilePath { get; set; }
    }
}
