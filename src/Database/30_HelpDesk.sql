-- IT help desk (clsHelpDesk): the request statuses its workflow sets, and the employee requests report.

-- The statuses clsHelpDesk moves a request through (AddInitialRequest … DisAgreeTask); requests are
-- listed through an inner join on them.
INSERT INTO tbl_help_status (status_id, status) VALUES (1, 'Request Initialized')
INSERT INTO tbl_help_status (status_id, status) VALUES (2, 'Accepted and Assigned')
INSERT INTO tbl_help_status (status_id, status) VALUES (3, 'Refused')
INSERT INTO tbl_help_status (status_id, status) VALUES (5, 'Task Completed')
INSERT INTO tbl_help_status (status_id, status) VALUES (6, 'Task Declined')
INSERT INTO tbl_help_status (status_id, status) VALUES (7, 'Task Closed')
INSERT INTO tbl_help_status (status_id, status) VALUES (8, 'Task Agreed')
INSERT INTO tbl_help_status (status_id, status) VALUES (14, 'Final disAgree')
GO

-- Requests created by, or assigned to, the employees of the departments @usercode heads, created
-- from @fromDate to @toDate (both mm/dd/yyyy, whole days) (clsHelpDesk.ReportMyEmpRequests)
CREATE PROCEDURE spr_help_my_emp_requests
    @usercode varchar(20),
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT request.req_id, request.created_dt, request.created_by, creator.user_name AS creator_name,
           request.creator_desc, request.priority, request.status, status.status AS status_name,
           request.assigned_user, assigned.user_name AS assigned_name, request.assigned_desc,
           request.expected_start_dt, request.expected_end_dt, request.real_start_dt, request.real_end_dt
    FROM tbl_help_request request
         INNER JOIN tbl_help_status status ON (request.status = status.status_id)
         LEFT OUTER JOIN tbl_mst_user creator ON (creator.user_code = request.created_by)
         LEFT OUTER JOIN tbl_mst_user assigned ON (assigned.user_code = request.assigned_user)
    WHERE (request.created_by IN (SELECT ud.user_code FROM tbl_mst_user_department ud
                                  INNER JOIN hr_department dep ON (dep.department_id = ud.department_id)
                                  WHERE dep.department_head = @usercode)
           OR request.assigned_user IN (SELECT ud.user_code FROM tbl_mst_user_department ud
                                        INNER JOIN hr_department dep ON (dep.department_id = ud.department_id)
                                        WHERE dep.department_head = @usercode))
      AND request.created_dt >= convert(datetime, @fromDate, 101)
      AND request.created_dt < dateadd(day, 1, convert(datetime, @toDate, 101))
    ORDER BY request.created_dt
GO
