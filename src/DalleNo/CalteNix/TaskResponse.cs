/*
 * Plain data shapes for a task reply: Result holds a numeric status, a detail text and a Task,
 * which carries a text status, creation time, id and links.
 */
using System;

namespace CalteNix
{
    public class TaskResponse
    {
        public class Result
        {
            public int status { get; set; }
            public String detail { get; set; }
            public Task task { get; set; }
        }
        public class Task
        {
            public string status { get; set; }
            public DateTime created { get; set; }
            public string id { get; set; }
            public Links links { get; set; }
        }
    }
}
