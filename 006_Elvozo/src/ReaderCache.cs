/*
 * Caches Reader3ds objects by the string form of their Uri, holding each one through a
 * WeakReference so a cached reader can still be garbage collected. Lookups check that the reader
 * is still alive and drop entries whose reader has been collected. AddReader inserts a reader only
 * when no live one is already stored under that key.
 */
using System;
using System.Collections.Generic;
using Elvozo;

class ReaderCache
{
    private static ReaderCache instance;
    private Dictionary<string, WeakReference> _reader3dsWeakReferencesDictionary;

    public static ReaderCache Instance
    {
        get
        {
            // The instance is created on first access. The constructor is public, so separate
            // caches can also exist.
            if (instance == null)
                instance = new ReaderCache();
            
            return instance;
        }
    }

    public ReaderCache()
    {
        this._reader3dsWeakReferencesDictionary = new Dictionary<string, WeakReference>();
    }

    /// <summary>
    /// Get Reader3ds or returns null if not yet cached.
    /// </summary>
    public Reader3ds GetReader(Uri uri)
    {
        string key = GetKey(uri);
        return GetReaderByKey(key);
    }

    public Reader3ds GetReaderByKey(string key)
    { 
        Reader3ds reader = null;

        // IsCachedKey removes an entry whose reader was collected, so a false result also clears
        // the key.
        if (IsCachedKey(key))
        {
            try
            {
                // Target can still become null between the liveness check and this read; the cast
                // then yields null.
                reader = this._reader3dsWeakReferencesDictionary[key].Target as Reader3ds;
            }
            catch (InvalidOperationException)
            {
                // InvalidOperationException can be thrown if another thread diposed the referenced object.
                reader = null;
            }
        }

        return reader;
    }

    public bool IsCached(Uri uri)
    {
        string key = GetKey(uri);
        return IsCachedKey(key);
    }

    public bool IsCachedKey(string key)
    {
        WeakReference reader3dsWeakReference;

        if (!this._reader3dsWeakReferencesDictionary.TryGetValue(key, out reader3dsWeakReference))
            return false;

        bool isReader3dsAlive = reader3dsWeakReference.IsAlive;

        // If Reader3ds is already disposed, remove reference from the Dictionary
        if (!isReader3dsAlive)
            this._reader3dsWeakReferencesDictionary.Remove(key);

        return isReader3dsAlive;
    }

    public void AddReader(Uri uri, Reader3ds reader3ds)
    {
        string key = GetKey(uri);

        // A dead entry was just removed by IsCachedKey, so Add cannot fail on a duplicate key. If
        // a live reader is already cached, it is kept and reader3ds is not stored.
        if (!IsCachedKey(key))
            this._reader3dsWeakReferencesDictionary.Add(key, new WeakReference(reader3ds));
    }

    private string GetKey(Uri uri)
    {
        // Uris with identical strings share one entry.
        return uri.ToString();
    }
}
