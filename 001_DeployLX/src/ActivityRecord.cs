/*
 * Stores one activity entry, with a source, title and description fixed at construction and
 * stamped with its creation time, all read back through getter methods.
 */
using System;

internal sealed class ActivityRecord : RecordBase
{
    readonly DateTime createdAt;
    readonly ActivitySource source;
    readonly string title;
    readonly string description;

    /// <summary>
    /// Chains to the full constructor with an empty description.
    /// </summary>
    public ActivityRecord(ActivitySource source, string title)
        : this(source, title, string.Empty)
    {
    }

    public ActivityRecord(ActivitySource source, string title, string description)
    {
        // Uses local time, not UTC, taken when the record is built.
        this.createdAt = DateTime.Now;
        this.source = source;
        this.title = title;
        this.description = description;
    }

    public DateTime GetCreatedAt() { return this.createdAt; }

    public ActivitySource GetSource() { return this.source; }

    public string GetTitle() { return this.title; }

    public string GetDescription() { return this.description; }
}
