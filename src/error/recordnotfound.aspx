<%@ Page %>
<!DOCTYPE html>
<html>
<head>
    <title>Record not found</title>
</head>
<body>
    <p>The record was not found.</p>
</body>
</html>
