/*
 * Stores audit results: named groups of messages, each message linking a title and an optional
 * description to a drawing ID and a list of entities. The lists are kept by reference as passed
 * in.
 */
using System;
using System.Collections.Generic;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.BaseDesigner.Information
{
    public class AuditGroup
    {
        public AuditGroup(string name, List<AuditMessage> messages)
        {
            Name = name;
            Messages = messages;
        }
        public AuditGroup(string name, int drawingID, List<AuditMessage> messages)
        {
            Name = name;
            Messages = messages;
            DrawingID = drawingID;
        }
        public string Name { get; set; }
        /// <summary>
        /// Stays -1 when the group is built with the constructor that takes no drawing ID.
        /// </summary>
        public int DrawingID { get; set; } = -1;
        public List<AuditMessage> Messages { get; set; }
    }
    public class AuditMessage
    {
        public enum MessageType
        {
            Warning, Error
        }
        public int ID;
        public AuditMessage(int id, string title, int drawing, List<Entity> ents)
        {
            ID = id;
            Title = title;
            DrawingID = drawing;
            Entities = ents;
        }
        /// <summary>
        /// The constructor does not set this, so a new message is a Warning, the enum's first
        /// member, until something assigns it.
        /// </summary>
        public MessageType Type { get; set; }
        public string Title { get; set; }
        public string Description { get; set; } = "";
        public int DrawingID { get; set; }
        public List<Entity> Entities { get; set; }
    }
}
