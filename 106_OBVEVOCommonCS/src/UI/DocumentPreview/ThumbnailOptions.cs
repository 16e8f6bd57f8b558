using System;

namespace OBVEVO.Common.CS.UI.DocumentPreview
{
  /// <summary>
  /// Flags can be combined with a bitwise OR. Each value uses its own bit.
  /// </summary>
  [Flags]
  public enum ThumbnailOptions
  {
    /// <summary>
    /// No option (size of icon if possible, no cache, thumbnails can be shared)
    /// </summary>
    None               = 0x0000,

    /// <summary>
    /// A bigger size of the thumbnail is acceptable
    /// </summary>
    BiggerSizeOk       = 0x0001,

    /// <summary>
    /// Thumbnail should not be cached to disk - memory cache only (if cache is enabled)
    /// </summary>
    InMemoryOnly       = 0x0002,

    /// <summary>
    /// Get only an icon, don't attempt to get a thumbnail
    /// </summary>
    IconOnly           = 0x0004,

    /// <summary>
    /// Get only a thumbnail, don't fall back to icon
    /// </summary>
    ThumbnailOnly      = 0x0008,

    /// <summary>
    /// Only 'create' a thumbnail from the cache
    /// </summary>
    InCacheOnly        = 0x0010,
  }
}
